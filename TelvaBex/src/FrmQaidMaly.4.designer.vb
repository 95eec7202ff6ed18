Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'ملاحظة: الإجراء التالي مطلوب بواسطة مصمم Windows Form
    'يمكن تعديله باستخدام مصمم Windows Form.  
    'لا تقم بتعديله باستخدام محرر الشفرة.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.ShowInCustomizationForm = False
        Me.colDocumentType.OptionsColumn.AllowEdit = False
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowIncrementalSearch = False
        Me.colDocumentType.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowMove = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        '
        'colDocumentID
        '
        Me.colDocumentID.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentID.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentID.Caption = "DocumentID"
        Me.colDocumentID.FieldName = "DocumentID"
        Me.colDocumentID.Name = "colDocumentID"
        Me.colDocumentID.OptionsColumn.ShowInCustomizationForm = False
        Me.colDocumentID.OptionsColumn.AllowEdit = False
        Me.colDocumentID.OptionsColumn.AllowFocus = False
        Me.colDocumentID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentID.OptionsColumn.AllowIncrementalSearch = False
        Me.colDocumentID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentID.OptionsColumn.AllowMove = False
        Me.colDocumentID.OptionsColumn.AllowShowHide = False
        Me.colDocumentID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentID.OptionsColumn.ReadOnly = True
        '
        'colDocumentWait
        '
        Me.colDocumentWait.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentWait.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentWait.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentWait.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentWait.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentWait.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.ShowInCustomizationForm = False
        Me.colDocumentWait.OptionsColumn.AllowEdit = False
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.AllowIncrementalSearch = False
        Me.colDocumentWait.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.AllowMove = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        '
        'colDel
        '
        Me.colDel.AppearanceCell.Options.UseTextOptions = True
        Me.colDel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDel.AppearanceHeader.Options.UseTextOptions = True
        Me.colDel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDel.Caption = "Del"
        Me.colDel.FieldName = "Del"
        Me.colDel.Name = "colDel"
        Me.colDel.OptionsColumn.ShowInCustomizationForm = False
        Me.colDel.OptionsColumn.AllowEdit = False
        Me.colDel.OptionsColumn.AllowFocus = False
        Me.colDel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDel.OptionsColumn.AllowIncrementalSearch = False
        Me.colDel.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDel.OptionsColumn.AllowMove = False
        Me.colDel.OptionsColumn.AllowShowHide = False
        Me.colDel.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDel.OptionsColumn.ReadOnly = True
        '
        'colCurrma
        '
        Me.colCurrma.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrma.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrma.Caption = "مدين"
        Me.colCurrma.DisplayFormat.FormatString = "n3"
        Me.colCurrma.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCurrma.FieldName = "Currma"
        Me.colCurrma.MinWidth = 90
        Me.colCurrma.Name = "colCurrma"
        Me.colCurrma.Visible = True
        Me.colCurrma.VisibleIndex = 2
        Me.colCurrma.Width = 110
        '
        'colCurrda
        '
        Me.colCurrda.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrda.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrda.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrda.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrda.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrda.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrda.Caption = "دائن"
        Me.colCurrda.DisplayFormat.FormatString = "n3"
        Me.colCurrda.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCurrda.FieldName = "Currda"
        Me.colCurrda.MinWidth = 90
        Me.colCurrda.Name = "colCurrda"
        Me.colCurrda.Visible = True
        Me.colCurrda.VisibleIndex = 3
        Me.colCurrda.Width = 110
        '
        'colCurrID
        '
        Me.colCurrID.Caption = "رقم العملة"
        Me.colCurrID.FieldName = "CurrID"
        Me.colCurrID.Name = "colCurrID"
        Me.colCurrID.OptionsColumn.ShowInCustomizationForm = False
        Me.colCurrID.OptionsColumn.AllowEdit = False
        Me.colCurrID.OptionsColumn.AllowFocus = False
        Me.colCurrID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCurrID.OptionsColumn.AllowIncrementalSearch = False
        Me.colCurrID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCurrID.OptionsColumn.AllowMove = False
        Me.colCurrID.OptionsColumn.AllowShowHide = False
        Me.colCurrID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCurrID.OptionsColumn.ReadOnly = True
        '
        'colCurrName
        '
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.Caption = "العملة"
        Me.colCurrName.ColumnEdit = Me.RepositoryItemQaidCurrency
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.MinWidth = 70
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.Visible = False
        Me.colCurrName.Width = 100
        '
        'RepositoryItemQaidCurrency
        '
        Me.RepositoryItemQaidCurrency.AutoHeight = False
        Me.RepositoryItemQaidCurrency.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidCurrency.Name = "RepositoryItemQaidCurrency"
        Me.RepositoryItemQaidCurrency.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colCurrSarf
        '
        Me.colCurrSarf.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrSarf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSarf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSarf.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrSarf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSarf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSarf.Caption = "سعر الصرف"
        Me.colCurrSarf.DisplayFormat.FormatString = "n4"
        Me.colCurrSarf.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCurrSarf.FieldName = "CurrSarf"
        Me.colCurrSarf.MinWidth = 60
        Me.colCurrSarf.Name = "colCurrSarf"
        Me.colCurrSarf.Visible = False
        Me.colCurrSarf.Width = 100
        '
        'colma
        '
        Me.colma.AppearanceCell.Options.UseTextOptions = True
        Me.colma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colma.AppearanceHeader.Options.UseTextOptions = True
        Me.colma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colma.Caption = "مدين - دينار"
        Me.colma.DisplayFormat.FormatString = "n3"
        Me.colma.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colma.FieldName = "ma"
        Me.colma.MinWidth = 90
        Me.colma.Name = "colma"
        Me.colma.Visible = False
        Me.colma.Width = 100
        '
        'colda
        '
        Me.colda.AppearanceCell.Options.UseTextOptions = True
        Me.colda.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colda.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colda.AppearanceHeader.Options.UseTextOptions = True
        Me.colda.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colda.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colda.Caption = "دائن - دينار"
        Me.colda.DisplayFormat.FormatString = "n3"
        Me.colda.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colda.FieldName = "da"
        Me.colda.MinWidth = 90
        Me.colda.Name = "colda"
        Me.colda.Visible = False
        Me.colda.Width = 100
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.Caption = "رقم الحساب"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.MaxWidth = 85
        Me.colTreeID.MinWidth = 85
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.ShowInCustomizationForm = False
        Me.colTreeID.OptionsColumn.AllowEdit = False
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.AllowIncrementalSearch = False
        Me.colTreeID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.AllowMove = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 85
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
        Me.colTreeParentName.Name = "colTreeParentName"
        Me.colTreeParentName.OptionsColumn.AllowFocus = False
        Me.colTreeParentName.OptionsColumn.ReadOnly = True
        Me.colTreeParentName.Visible = False
        Me.colTreeParentName.Width = 149
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "الحساب"
        Me.colTreeName.ColumnEdit = Me.RepositoryItemQaidTree
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 1
        Me.colTreeName.MinWidth = 220
        Me.colTreeName.Width = 260
        '
        'RepositoryItemQaidTree
        '
        Me.RepositoryItemQaidTree.AutoHeight = False
        Me.RepositoryItemQaidTree.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidTree.Name = "RepositoryItemQaidTree"
        Me.RepositoryItemQaidTree.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colPartyName
        '
        Me.colPartyName.AppearanceCell.Options.UseTextOptions = True
        Me.colPartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPartyName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.colPartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPartyName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPartyName.Caption = "الأستاذ المساعد"
        Me.colPartyName.FieldName = "PartyName"
        Me.colPartyName.Name = "colPartyName"
        Me.colPartyName.ColumnEdit = Me.RepositoryItemQaidTree
        Me.colPartyName.OptionsColumn.AllowFocus = True
        Me.colPartyName.OptionsColumn.ReadOnly = True
        Me.colPartyName.Width = 130
        '
        'colTreeCostName
        '
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.ColumnEdit = Me.RepositoryItemQaidTreeCost
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.Visible = True
        Me.colTreeCostName.VisibleIndex = 5
        Me.colTreeCostName.MinWidth = 90
        Me.colTreeCostName.Width = 130
        '
        'RepositoryItemQaidTreeCost
        '
        Me.RepositoryItemQaidTreeCost.AutoHeight = False
        Me.RepositoryItemQaidTreeCost.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidTreeCost.Name = "RepositoryItemQaidTreeCost"
        Me.RepositoryItemQaidTreeCost.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colProjectName
        '
        Me.colProjectName.AppearanceCell.Options.UseTextOptions = True
        Me.colProjectName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectName.AppearanceHeader.Options.UseTextOptions = True
        Me.colProjectName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectName.Caption = "المشروع"
        Me.colProjectName.ColumnEdit = Me.RepositoryItemQaidProject
        Me.colProjectName.FieldName = "ProjectName"
        Me.colProjectName.Name = "colProjectName"
        Me.colProjectName.MinWidth = 90
        Me.colProjectName.Width = 90
        '
        'RepositoryItemQaidProject
        '
        Me.RepositoryItemQaidProject.AutoHeight = False
        Me.RepositoryItemQaidProject.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidProject.Name = "RepositoryItemQaidProject"
        Me.RepositoryItemQaidProject.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colProjectItemName
        '
        Me.colProjectItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colProjectItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colProjectItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectItemName.Caption = "بند المشروع"
        Me.colProjectItemName.ColumnEdit = Me.RepositoryItemQaidProjectItem
        Me.colProjectItemName.FieldName = "ProjectItemName"
        Me.colProjectItemName.Name = "colProjectItemName"
        Me.colProjectItemName.Width = 90
        '
        'RepositoryItemQaidProjectItem
        '
        Me.RepositoryItemQaidProjectItem.AutoHeight = False
        Me.RepositoryItemQaidProjectItem.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidProjectItem.Name = "RepositoryItemQaidProjectItem"
        Me.RepositoryItemQaidProjectItem.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colLineOptions
        '
        Me.colLineOptions.Caption = " "
        Me.colLineOptions.AppearanceCell.Options.UseTextOptions = True
        Me.colLineOptions.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOptions.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineOptions.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOptions.ColumnEdit = Me.RepositoryItemQaidLineOptions
        Me.colLineOptions.FieldName = "LineOptions"
        Me.colLineOptions.Name = "colLineOptions"
        Me.colLineOptions.ToolTip = "خيارات إضافية للبند: مركز التكلفة وأمر العمل والمشروع وبنده والبيان"
        Me.colLineOptions.UnboundDataType = GetType(String)
        Me.colLineOptions.OptionsColumn.AllowSize = False
        Me.colLineOptions.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colLineOptions.OptionsColumn.AllowMove = False
        Me.colLineOptions.OptionsColumn.ShowInCustomizationForm = False
        Me.colLineOptions.OptionsColumn.ShowCaption = False
        Me.colLineOptions.OptionsColumn.FixedWidth = True
        Me.colLineOptions.OptionsFilter.AllowFilter = False
        Me.colLineOptions.MinWidth = 28
        Me.colLineOptions.Width = 28
        '
        'RepositoryItemQaidLineOptions
        '
        Me.RepositoryItemQaidLineOptions.AutoHeight = False
        Me.RepositoryItemQaidLineOptions.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.RepositoryItemQaidLineOptions.Buttons(0).ImageOptions.SvgImage = CType(resources.GetObject("RepositoryItemQaidLineOptions.EditButton.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RepositoryItemQaidLineOptions.Buttons(0).ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.RepositoryItemQaidLineOptions.Buttons(0).ToolTip = "خيارات إضافية للبند"
        Me.RepositoryItemQaidLineOptions.Name = "RepositoryItemQaidLineOptions"
        Me.RepositoryItemQaidLineOptions.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'colGarmetraAmalName
        '
        Me.colGarmetraAmalName.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalName.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalName.Caption = "أمر العمل"
        Me.colGarmetraAmalName.ColumnEdit = Me.RepositoryItemQaidGarmetraAmal
        Me.colGarmetraAmalName.FieldName = "GarmetraAmalName"
        Me.colGarmetraAmalName.Name = "colGarmetraAmalName"
        Me.colGarmetraAmalName.Visible = False
        Me.colGarmetraAmalName.MinWidth = 90
        Me.colGarmetraAmalName.Width = 90
        '
        'RepositoryItemQaidGarmetraAmal
        '
        Me.RepositoryItemQaidGarmetraAmal.AutoHeight = False
        Me.RepositoryItemQaidGarmetraAmal.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidGarmetraAmal.Name = "RepositoryItemQaidGarmetraAmal"
        Me.RepositoryItemQaidGarmetraAmal.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'colGarmetraAmalHarakaType
        '
        Me.colGarmetraAmalHarakaType.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalHarakaType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalHarakaType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalHarakaType.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalHarakaType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalHarakaType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalHarakaType.Caption = "نوع الحركة"
        Me.colGarmetraAmalHarakaType.ColumnEdit = Me.RepositoryItemQaidGarmetraAmalHarakaType
        Me.colGarmetraAmalHarakaType.FieldName = "GarmetraAmalHarakaType"
        Me.colGarmetraAmalHarakaType.Name = "colGarmetraAmalHarakaType"
        Me.colGarmetraAmalHarakaType.Visible = False
        Me.colGarmetraAmalHarakaType.MinWidth = 90
        Me.colGarmetraAmalHarakaType.Width = 90
        '
        'RepositoryItemQaidGarmetraAmalHarakaType
        '
        Me.RepositoryItemQaidGarmetraAmalHarakaType.AutoHeight = False
        Me.RepositoryItemQaidGarmetraAmalHarakaType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidGarmetraAmalHarakaType.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("صرف مواد مباشرة", CType(0, Object), -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تحميل عمل مباشر", CType(1, Object), -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تكاليف صنع إضافية", CType(2, Object), -1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("رصيد أول المدة", CType(3, Object), -1)})
        Me.RepositoryItemQaidGarmetraAmalHarakaType.Name = "RepositoryItemQaidGarmetraAmalHarakaType"
        '
        'colNote
        '
        Me.colNote.AppearanceCell.Options.UseTextOptions = True
        Me.colNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNote.Caption = "البيان"
        Me.colNote.FieldName = "Note"
        Me.colNote.Name = "colNote"
        Me.colNote.Visible = True
        Me.colNote.VisibleIndex = 4
        Me.colNote.MinWidth = 200
        Me.colNote.Width = 218
        '
        'colLineDate
        '
        Me.colLineDate.AppearanceCell.Options.UseTextOptions = True
        Me.colLineDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineDate.Caption = "تاريخ البند"
        Me.colLineDate.ColumnEdit = Me.RepositoryItemQaidLineDate
        Me.colLineDate.FieldName = "LineDate"
        Me.colLineDate.Name = "colLineDate"
        Me.colLineDate.Visible = False
        Me.colLineDate.MinWidth = 90
        Me.colLineDate.Width = 100
        '
        'RepositoryItemQaidLineDate
        '
        Me.RepositoryItemQaidLineDate.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.RepositoryItemQaidLineDate.AutoHeight = False
        Me.RepositoryItemQaidLineDate.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidLineDate.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemQaidLineDate.Name = "RepositoryItemQaidLineDate"
        '
        'colGarmetraAmalID
        '
        Me.colGarmetraAmalID.AppearanceCell.Options.UseTextOptions = True
        Me.colGarmetraAmalID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalID.AppearanceHeader.Options.UseTextOptions = True
        Me.colGarmetraAmalID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGarmetraAmalID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGarmetraAmalID.Caption = "GarmetraAmalID"
        Me.colGarmetraAmalID.FieldName = "GarmetraAmalID"
        Me.colGarmetraAmalID.Name = "colGarmetraAmalID"
        Me.colGarmetraAmalID.OptionsColumn.ShowInCustomizationForm = False
        Me.colGarmetraAmalID.OptionsColumn.AllowEdit = False
        Me.colGarmetraAmalID.OptionsColumn.AllowFocus = False
        Me.colGarmetraAmalID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGarmetraAmalID.OptionsColumn.AllowIncrementalSearch = False
        Me.colGarmetraAmalID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGarmetraAmalID.OptionsColumn.AllowMove = False
        Me.colGarmetraAmalID.OptionsColumn.AllowShowHide = False
        Me.colGarmetraAmalID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colGarmetraAmalID.OptionsColumn.ReadOnly = True
        '
        'PanelControl2
        '
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Controls.Add(Me.GroupControl2)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl2.Location = New System.Drawing.Point(0, 521)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(938, 53)
        Me.PanelControl2.TabIndex = 103
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.LblAlfarqAlmaly)
        Me.GroupControl2.Controls.Add(Me.AlfarqAlmaly)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.SumDa)
        Me.GroupControl2.Controls.Add(Me.SumMa)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(3, 0)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(935, 53)
        Me.GroupControl2.TabIndex = 0
        '
        'LblAlfarqAlmaly
        '
        Me.LblAlfarqAlmaly.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LblAlfarqAlmaly.Appearance.Options.UseFont = True
        Me.LblAlfarqAlmaly.Location = New System.Drawing.Point(176, 17)
        Me.LblAlfarqAlmaly.Margin = New System.Windows.Forms.Padding(4)
        Me.LblAlfarqAlmaly.Name = "LblAlfarqAlmaly"
        Me.LblAlfarqAlmaly.Size = New System.Drawing.Size(129, 19)
        Me.LblAlfarqAlmaly.TabIndex = 4
        Me.LblAlfarqAlmaly.Tag = "الفرق المالي"
        Me.LblAlfarqAlmaly.Text = "الفرق المالي - مدين :"
        '
        'AlfarqAlmaly
        '
        Me.AlfarqAlmaly.Location = New System.Drawing.Point(21, 13)
        Me.AlfarqAlmaly.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.AlfarqAlmaly.Name = "AlfarqAlmaly"
        Me.AlfarqAlmaly.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.AlfarqAlmaly.Properties.Appearance.Options.UseFont = True
        Me.AlfarqAlmaly.Properties.Appearance.Options.UseTextOptions = True
        Me.AlfarqAlmaly.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlfarqAlmaly.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AlfarqAlmaly.Properties.ReadOnly = True
        Me.AlfarqAlmaly.Size = New System.Drawing.Size(147, 26)
        Me.AlfarqAlmaly.TabIndex = 5
        Me.AlfarqAlmaly.TabStop = False
        Me.AlfarqAlmaly.Tag = "SkipDirtyEvent"
        Me.AlfarqAlmaly.ToolTip = "رقم العملية"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(477, 17)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(133, 19)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "إجمالي القيمة - دائن :"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(778, 17)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(137, 19)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "إجمالي القيمة - مدين :"
        '
        'SumDa
        '
        Me.SumDa.Location = New System.Drawing.Point(322, 13)
        Me.SumDa.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SumDa.Name = "SumDa"
        Me.SumDa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SumDa.Properties.Appearance.Options.UseFont = True
        Me.SumDa.Properties.Appearance.Options.UseTextOptions = True
        Me.SumDa.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SumDa.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SumDa.Properties.ReadOnly = True
        Me.SumDa.Size = New System.Drawing.Size(147, 26)
        Me.SumDa.TabIndex = 3
        Me.SumDa.TabStop = False
        Me.SumDa.Tag = "SkipDirtyEvent"
        Me.SumDa.ToolTip = "رقم العملية"
        '
        'SumMa
        '
        Me.SumMa.Location = New System.Drawing.Point(623, 13)
        Me.SumMa.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SumMa.Name = "SumMa"
        Me.SumMa.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.SumMa.Properties.Appearance.Options.UseFont = True
        Me.SumMa.Properties.Appearance.Options.UseTextOptions = True
        Me.SumMa.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SumMa.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SumMa.Properties.ReadOnly = True
        Me.SumMa.Size = New System.Drawing.Size(147, 26)
        Me.SumMa.TabIndex = 1
        Me.SumMa.TabStop = False
        Me.SumMa.Tag = "SkipDirtyEvent"
        Me.SumMa.ToolTip = "رقم العملية"
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(938, 0)
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 619)
        '
        'BarDockControl1
        '
        Me.BarDockControl1.CausesValidation = False
        Me.BarDockControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.BarDockControl1.Location = New System.Drawing.Point(938, 0)
        Me.BarDockControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BarDockControl1.Size = New System.Drawing.Size(0, 619)
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.BarDockControl2)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarTreeHaraka, Me.BarEditQaid, Me.BarDeleteQaid, Me.BarOrderUp, Me.BarOrderDown, Me.BarOrderSave})
        Me.BarManager1.MaxItemId = 6
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Size = New System.Drawing.Size(938, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 619)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Size = New System.Drawing.Size(938, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 619)
        '
        'BarDockControl2
        '
        Me.BarDockControl2.CausesValidation = False
        Me.BarDockControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.BarDockControl2.Location = New System.Drawing.Point(938, 0)
        Me.BarDockControl2.Manager = Me.BarManager1
        Me.BarDockControl2.Size = New System.Drawing.Size(0, 619)
        '
        'BarTreeHaraka
        '
        Me.BarTreeHaraka.Caption = "تقرير كشف حساب"
        Me.BarTreeHaraka.Id = 0
        Me.BarTreeHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BarTreeHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarTreeHaraka.Name = "BarTreeHaraka"
    End Sub

End Class
