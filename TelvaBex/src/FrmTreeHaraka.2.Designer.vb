Partial Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Me.colEnterNo.AppearanceCell.Options.UseTextOptions = True
        Me.colEnterNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEnterNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEnterNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colEnterNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEnterNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEnterNo.Caption = "رقم الدخول"
        Me.colEnterNo.FieldName = "EnterNo"
        Me.colEnterNo.Name = "colEnterNo"
        Me.colEnterNo.OptionsColumn.AllowEdit = False
        Me.colEnterNo.OptionsColumn.AllowFocus = False
        Me.colEnterNo.OptionsColumn.AllowShowHide = False
        Me.colEnterNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colEnterNo.OptionsColumn.ReadOnly = True
        Me.colEnterNo.OptionsColumn.ShowInCustomizationForm = False
        Me.colEnterNo.Width = 64
        '
        'colVisitFatra
        '
        Me.colVisitFatra.AppearanceCell.Options.UseTextOptions = True
        Me.colVisitFatra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colVisitFatra.AppearanceHeader.Options.UseTextOptions = True
        Me.colVisitFatra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colVisitFatra.Caption = "الفترة"
        Me.colVisitFatra.FieldName = "VisitFatra"
        Me.colVisitFatra.Name = "colVisitFatra"
        Me.colVisitFatra.OptionsColumn.AllowEdit = False
        Me.colVisitFatra.OptionsColumn.AllowFocus = False
        Me.colVisitFatra.OptionsColumn.AllowShowHide = False
        Me.colVisitFatra.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colVisitFatra.OptionsColumn.ReadOnly = True
        Me.colVisitFatra.OptionsColumn.ShowInCustomizationForm = False
        Me.colVisitFatra.Width = 62
        '
        'colPayMethodName
        '
        Me.colPayMethodName.AppearanceCell.Options.UseTextOptions = True
        Me.colPayMethodName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPayMethodName.AppearanceHeader.Options.UseTextOptions = True
        Me.colPayMethodName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPayMethodName.Caption = "طريقة الدفع"
        Me.colPayMethodName.FieldName = "PayMethodName"
        Me.colPayMethodName.Name = "colPayMethodName"
        Me.colPayMethodName.OptionsColumn.AllowEdit = False
        Me.colPayMethodName.OptionsColumn.AllowFocus = False
        Me.colPayMethodName.OptionsColumn.AllowShowHide = False
        Me.colPayMethodName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colPayMethodName.OptionsColumn.ReadOnly = True
        Me.colPayMethodName.OptionsColumn.ShowInCustomizationForm = False
        Me.colPayMethodName.Width = 70
        '
        'colSickName
        '
        Me.colSickName.AppearanceCell.Options.UseTextOptions = True
        Me.colSickName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.Caption = "اسم الحالة"
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.Name = "colSickName"
        Me.colSickName.OptionsColumn.AllowEdit = False
        Me.colSickName.OptionsColumn.AllowFocus = False
        Me.colSickName.OptionsColumn.AllowShowHide = False
        Me.colSickName.OptionsColumn.ReadOnly = True
        Me.colSickName.OptionsColumn.ShowInCustomizationForm = False
        Me.colSickName.Width = 94
        '
        'colEiadaName
        '
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.Caption = "اسم القسم"
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowEdit = False
        Me.colEiadaName.OptionsColumn.AllowFocus = False
        Me.colEiadaName.OptionsColumn.AllowShowHide = False
        Me.colEiadaName.OptionsColumn.ReadOnly = True
        Me.colEiadaName.OptionsColumn.ShowInCustomizationForm = False
        Me.colEiadaName.Width = 86
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.Caption = "اسم الطبيب"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.Name = "colDocName"
        Me.colDocName.OptionsColumn.AllowEdit = False
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.AllowShowHide = False
        Me.colDocName.OptionsColumn.ReadOnly = True
        Me.colDocName.OptionsColumn.ShowInCustomizationForm = False
        Me.colDocName.Width = 86
        '
        'colComName
        '
        Me.colComName.AppearanceCell.Options.UseTextOptions = True
        Me.colComName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComName.AppearanceHeader.Options.UseTextOptions = True
        Me.colComName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComName.Caption = "شركة التأمين"
        Me.colComName.FieldName = "ComName"
        Me.colComName.Name = "colComName"
        Me.colComName.OptionsColumn.AllowEdit = False
        Me.colComName.OptionsColumn.AllowFocus = False
        Me.colComName.OptionsColumn.AllowShowHide = False
        Me.colComName.OptionsColumn.ReadOnly = True
        Me.colComName.OptionsColumn.ShowInCustomizationForm = False
        Me.colComName.Width = 86
        '
        'colPayMethod
        '
        Me.colPayMethod.Caption = "PayMethod"
        Me.colPayMethod.FieldName = "PayMethod"
        Me.colPayMethod.Name = "colPayMethod"
        Me.colPayMethod.OptionsColumn.AllowEdit = False
        Me.colPayMethod.OptionsColumn.AllowFocus = False
        Me.colPayMethod.OptionsColumn.AllowShowHide = False
        Me.colPayMethod.OptionsColumn.ReadOnly = True
        Me.colPayMethod.OptionsColumn.ShowInCustomizationForm = False
        '
        'colChPrivate
        '
        Me.colChPrivate.Caption = "ChPrivate"
        Me.colChPrivate.FieldName = "ChPrivate"
        Me.colChPrivate.Name = "colChPrivate"
        Me.colChPrivate.OptionsColumn.AllowEdit = False
        Me.colChPrivate.OptionsColumn.AllowFocus = False
        Me.colChPrivate.OptionsColumn.AllowShowHide = False
        Me.colChPrivate.OptionsColumn.ReadOnly = True
        Me.colChPrivate.OptionsColumn.ShowInCustomizationForm = False
        '
        'colChCompany
        '
        Me.colChCompany.Caption = "ChCompany"
        Me.colChCompany.FieldName = "ChCompany"
        Me.colChCompany.Name = "colChCompany"
        Me.colChCompany.OptionsColumn.AllowEdit = False
        Me.colChCompany.OptionsColumn.AllowFocus = False
        Me.colChCompany.OptionsColumn.AllowShowHide = False
        Me.colChCompany.OptionsColumn.ReadOnly = True
        Me.colChCompany.OptionsColumn.ShowInCustomizationForm = False
        '
        'colma
        '
        Me.colma.AppearanceCell.Options.UseTextOptions = True
        Me.colma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colma.AppearanceHeader.Options.UseTextOptions = True
        Me.colma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colma.Caption = "مدين/ عليه"
        Me.colma.FieldName = "ma"
        Me.colma.MinWidth = 90
        Me.colma.Name = "colma"
        Me.colma.OptionsColumn.AllowEdit = False
        Me.colma.OptionsColumn.AllowFocus = False
        Me.colma.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colma.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colma.OptionsColumn.ReadOnly = True
        Me.colma.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ma", "{0:N3}")})
        Me.colma.Visible = True
        Me.colma.VisibleIndex = 6
        Me.colma.Width = 110
        '
        'colda
        '
        Me.colda.AppearanceCell.Options.UseTextOptions = True
        Me.colda.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colda.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colda.AppearanceHeader.Options.UseTextOptions = True
        Me.colda.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colda.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colda.Caption = "دائن/ له"
        Me.colda.FieldName = "da"
        Me.colda.MinWidth = 90
        Me.colda.Name = "colda"
        Me.colda.OptionsColumn.AllowEdit = False
        Me.colda.OptionsColumn.AllowFocus = False
        Me.colda.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colda.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colda.OptionsColumn.ReadOnly = True
        Me.colda.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "da", "{0:N3}")})
        Me.colda.Visible = True
        Me.colda.VisibleIndex = 7
        Me.colda.Width = 110
        '
        'colMelsavel
        '
        Me.colMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.Caption = "الرصيد"
        Me.colMelsavel.FieldName = "Melsavel"
        Me.colMelsavel.MinWidth = 90
        Me.colMelsavel.Name = "colMelsavel"
        Me.colMelsavel.OptionsColumn.AllowEdit = False
        Me.colMelsavel.OptionsColumn.AllowFocus = False
        Me.colMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMelsavel.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMelsavel.OptionsColumn.ReadOnly = True
        Me.colMelsavel.Visible = True
        Me.colMelsavel.VisibleIndex = 8
        Me.colMelsavel.Width = 110
        '
        'ColNote
        '
        Me.ColNote.AppearanceCell.Options.UseTextOptions = True
        Me.ColNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColNote.AppearanceHeader.Options.UseTextOptions = True
        Me.ColNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColNote.Caption = "البيان"
        Me.ColNote.FieldName = "Note"
        Me.ColNote.MaxWidth = 500
        Me.ColNote.Name = "ColNote"
        Me.ColNote.OptionsColumn.AllowFocus = False
        Me.ColNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.ColNote.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.ColNote.OptionsColumn.ReadOnly = True
        Me.ColNote.Visible = True
        Me.ColNote.VisibleIndex = 5
        Me.ColNote.Width = 230
        '
        'colFatoraDetailsNote
        '
        Me.colFatoraDetailsNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.Caption = "بيان الفاتورة"
        Me.colFatoraDetailsNote.FieldName = "FatoraDetailsNote"
        Me.colFatoraDetailsNote.Name = "colFatoraDetailsNote"
        Me.colFatoraDetailsNote.OptionsColumn.AllowFocus = False
        Me.colFatoraDetailsNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraDetailsNote.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraDetailsNote.OptionsColumn.ReadOnly = True
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.MinWidth = 17
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowEdit = False
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowMove = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.Width = 64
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
        Me.colDocumentWait.OptionsColumn.AllowEdit = False
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.AllowMove = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        '
        'colSetPoint
        '
        Me.colSetPoint.AppearanceCell.Options.UseTextOptions = True
        Me.colSetPoint.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSetPoint.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSetPoint.AppearanceHeader.Options.UseTextOptions = True
        Me.colSetPoint.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSetPoint.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSetPoint.Caption = "colSetPoint"
        Me.colSetPoint.FieldName = "SetPoint"
        Me.colSetPoint.Name = "colSetPoint"
        Me.colSetPoint.OptionsColumn.AllowEdit = False
        Me.colSetPoint.OptionsColumn.AllowFocus = False
        Me.colSetPoint.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSetPoint.OptionsColumn.AllowMove = False
        Me.colSetPoint.OptionsColumn.AllowShowHide = False
        Me.colSetPoint.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSetPoint.OptionsColumn.ReadOnly = True
        '
        'colSetPointNote
        '
        Me.colSetPointNote.AppearanceCell.Options.UseTextOptions = True
        Me.colSetPointNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSetPointNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSetPointNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colSetPointNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSetPointNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSetPointNote.Caption = "بيان مطابقة"
        Me.colSetPointNote.FieldName = "SetPointNote"
        Me.colSetPointNote.Name = "colSetPointNote"
        Me.colSetPointNote.OptionsColumn.AllowFocus = False
        Me.colSetPointNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSetPointNote.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSetPointNote.OptionsColumn.ReadOnly = True
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(954, 173)
        Me.SidePanelTop.TabIndex = 7
        Me.SidePanelTop.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl2)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(954, 173)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات الـحسـاب"
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.BranchID)
        Me.GroupControl2.Controls.Add(Me.BranchName)
        Me.GroupControl2.Controls.Add(Me.LabelBranch)
        Me.GroupControl2.Controls.Add(Me.ProjectID)
        Me.GroupControl2.Controls.Add(Me.ProjectName)
        Me.GroupControl2.Controls.Add(Me.LabelProject)
        Me.GroupControl2.Controls.Add(Me.GroupHospitalFilters)
        Me.GroupControl2.Controls.Add(Me.LabelItemSar)
        Me.GroupControl2.Controls.Add(Me.FromQaidID)
        Me.GroupControl2.Controls.Add(Me.LabelItemSarJ)
        Me.GroupControl2.Controls.Add(Me.ToQaidID)
        Me.GroupControl2.Controls.Add(Me.ChLandPrint)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl2.Controls.Add(Me.LabelControl37)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl2.Controls.Add(Me.OrderByDate)
        Me.GroupControl2.Controls.Add(Me.ChShowFatoraDetails)
        Me.GroupControl2.Controls.Add(Me.ChWaitHarakaOnly)
        Me.GroupControl2.Controls.Add(Me.TreeName)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.CurrID)
        Me.GroupControl2.Controls.Add(Me.FromDate)
        Me.GroupControl2.Controls.Add(Me.CurrName)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.TreeCostID)
        Me.GroupControl2.Controls.Add(Me.ToDate)
        Me.GroupControl2.Controls.Add(Me.TreeCostName)
        Me.GroupControl2.Controls.Add(Me.LabelControl5)
        Me.GroupControl2.Controls.Add(Me.LabelControl27)
        Me.GroupControl2.Controls.Add(Me.TreeID)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(-4, 22)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(956, 149)
        Me.GroupControl2.TabIndex = 0
        '
        'GroupHospitalFilters
        '
        Me.GroupHospitalFilters.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupHospitalFilters.Controls.Add(Me.GroupHospitalPayType)
        Me.GroupHospitalFilters.Controls.Add(Me.GroupHospitalSickType)
        Me.GroupHospitalFilters.Controls.Add(Me.CmbVisitFatra)
        Me.GroupHospitalFilters.Controls.Add(Me.CmbPayMethod)
        Me.GroupHospitalFilters.Controls.Add(Me.ToEnterNo)
        Me.GroupHospitalFilters.Controls.Add(Me.FromEnterNo)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalVisitFatra)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalPayMethod)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalPayType)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalEnterNo)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalToEnterNo)
        Me.GroupHospitalFilters.Controls.Add(Me.LabelHospitalFromEnterNo)
        Me.GroupHospitalFilters.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupHospitalFilters.Location = New System.Drawing.Point(0, 101)
        Me.GroupHospitalFilters.Name = "GroupHospitalFilters"
        Me.GroupHospitalFilters.ShowCaption = False
        Me.GroupHospitalFilters.Size = New System.Drawing.Size(956, 48)
        Me.GroupHospitalFilters.TabIndex = 1
        Me.GroupHospitalFilters.Visible = False
        '
        'GroupHospitalPayType
        '
        Me.GroupHospitalPayType.Controls.Add(Me.ChNaqdy)
        Me.GroupHospitalPayType.Controls.Add(Me.ChAllCompany)
        Me.GroupHospitalPayType.Controls.Add(Me.ChCard)
        Me.GroupHospitalPayType.Controls.Add(Me.ChAjel)
        Me.GroupHospitalPayType.Location = New System.Drawing.Point(241, 10)
        Me.GroupHospitalPayType.Name = "GroupHospitalPayType"
        Me.GroupHospitalPayType.ShowCaption = False
        Me.GroupHospitalPayType.Size = New System.Drawing.Size(197, 31)
        Me.GroupHospitalPayType.TabIndex = 10
        Me.GroupHospitalPayType.Text = "نوع المعاملة"
        '
        'ChNaqdy
        '
        Me.ChNaqdy.EditValue = True
        Me.ChNaqdy.EnterMoveNextControl = True
        Me.ChNaqdy.Location = New System.Drawing.Point(145, 6)
        Me.ChNaqdy.Name = "ChNaqdy"
        Me.ChNaqdy.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChNaqdy.Properties.Appearance.Options.UseFont = True
        Me.ChNaqdy.Properties.AutoWidth = True
        Me.ChNaqdy.Properties.Caption = "نقدي"
        Me.ChNaqdy.Size = New System.Drawing.Size(48, 20)
        Me.ChNaqdy.TabIndex = 0
        Me.ChNaqdy.TabStop = False
        Me.ChNaqdy.Tag = "CLEAR"
        Me.ChNaqdy.ToolTip = "حالات الخاص النقدية"
        '
        'ChAllCompany
        '
        Me.ChAllCompany.EditValue = True
        Me.ChAllCompany.EnterMoveNextControl = True
        Me.ChAllCompany.Location = New System.Drawing.Point(1, 6)
        Me.ChAllCompany.Name = "ChAllCompany"
        Me.ChAllCompany.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChAllCompany.Properties.Appearance.Options.UseFont = True
        Me.ChAllCompany.Properties.AutoWidth = True
        Me.ChAllCompany.Properties.Caption = "شركات"
        Me.ChAllCompany.Size = New System.Drawing.Size(55, 20)
        Me.ChAllCompany.TabIndex = 3
        Me.ChAllCompany.TabStop = False
        Me.ChAllCompany.Tag = "CLEAR"
        Me.ChAllCompany.ToolTip = "حالات الخاص الآجلة والبطاقة والشركات النقدية والآجلة والبطاقة"
        '
        'ChCard
        '
        Me.ChCard.EditValue = True
        Me.ChCard.EnterMoveNextControl = True
        Me.ChCard.Location = New System.Drawing.Point(54, 6)
        Me.ChCard.Name = "ChCard"
        Me.ChCard.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChCard.Properties.Appearance.Options.UseFont = True
        Me.ChCard.Properties.AutoWidth = True
        Me.ChCard.Properties.Caption = "بطاقة"
        Me.ChCard.Size = New System.Drawing.Size(52, 20)
        Me.ChCard.TabIndex = 2
        Me.ChCard.TabStop = False
        Me.ChCard.Tag = "CLEAR"
        Me.ChCard.ToolTip = "حالات الخاص البطاقة"
        '
        'ChAjel
        '
        Me.ChAjel.EditValue = True
        Me.ChAjel.EnterMoveNextControl = True
        Me.ChAjel.Location = New System.Drawing.Point(104, 6)
        Me.ChAjel.Name = "ChAjel"
        Me.ChAjel.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChAjel.Properties.Appearance.Options.UseFont = True
        Me.ChAjel.Properties.AutoWidth = True
        Me.ChAjel.Properties.Caption = "آجـل"
        Me.ChAjel.Size = New System.Drawing.Size(42, 20)
        Me.ChAjel.TabIndex = 1
        Me.ChAjel.TabStop = False
        Me.ChAjel.Tag = "CLEAR"
        Me.ChAjel.ToolTip = "حالات الخاص الآجلة"
        '
        'GroupHospitalSickType
        '
        Me.GroupHospitalSickType.Controls.Add(Me.ChPrivate)
        Me.GroupHospitalSickType.Controls.Add(Me.ChCompany)
        Me.GroupHospitalSickType.Location = New System.Drawing.Point(442, 10)
        Me.GroupHospitalSickType.Name = "GroupHospitalSickType"
        Me.GroupHospitalSickType.ShowCaption = False
        Me.GroupHospitalSickType.Size = New System.Drawing.Size(118, 31)
        Me.GroupHospitalSickType.TabIndex = 9
        Me.GroupHospitalSickType.Text = "نوع المعاملة"
        '
        'ChPrivate
        '
        Me.ChPrivate.EditValue = True
        Me.ChPrivate.EnterMoveNextControl = True
        Me.ChPrivate.Location = New System.Drawing.Point(62, 7)
        Me.ChPrivate.Name = "ChPrivate"
        Me.ChPrivate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChPrivate.Properties.Appearance.Options.UseFont = True
        Me.ChPrivate.Properties.AutoWidth = True
        Me.ChPrivate.Properties.Caption = "خــاص"
        Me.ChPrivate.Size = New System.Drawing.Size(52, 20)
        Me.ChPrivate.TabIndex = 0
        Me.ChPrivate.TabStop = False
        Me.ChPrivate.Tag = "CLEAR"
        '
        'ChCompany
        '
        Me.ChCompany.EditValue = True
        Me.ChCompany.EnterMoveNextControl = True
        Me.ChCompany.Location = New System.Drawing.Point(3, 7)
        Me.ChCompany.Name = "ChCompany"
        Me.ChCompany.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.ChCompany.Properties.Appearance.Options.UseFont = True
        Me.ChCompany.Properties.AutoWidth = True
        Me.ChCompany.Properties.Caption = "شركــة"
        Me.ChCompany.Size = New System.Drawing.Size(52, 20)
        Me.ChCompany.TabIndex = 1
        Me.ChCompany.TabStop = False
        Me.ChCompany.Tag = "CLEAR"
        '
        'CmbVisitFatra
        '
        Me.CmbVisitFatra.EditValue = "الـكــــل"
        Me.CmbVisitFatra.Location = New System.Drawing.Point(793, 14)
        Me.CmbVisitFatra.Name = "CmbVisitFatra"
        Me.CmbVisitFatra.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbVisitFatra.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbVisitFatra.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbVisitFatra.Properties.Items.AddRange(New Object() {"الـكــــل", "صباحية", "مسائية", "ليلية", "مناوبة"})
        Me.CmbVisitFatra.Properties.MaxLength = 14
        Me.CmbVisitFatra.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbVisitFatra.Size = New System.Drawing.Size(112, 22)
        Me.CmbVisitFatra.TabIndex = 1
        Me.CmbVisitFatra.TabStop = False
        '
        'CmbPayMethod
        '
        Me.CmbPayMethod.EditValue = "الـكــــل"
        Me.CmbPayMethod.Location = New System.Drawing.Point(631, 14)
        Me.CmbPayMethod.Name = "CmbPayMethod"
        Me.CmbPayMethod.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbPayMethod.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbPayMethod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbPayMethod.Properties.Items.AddRange(New Object() {"الـكــــل", "نقدي", "آجـل", "بطاقة"})
        Me.CmbPayMethod.Properties.MaxLength = 14
        Me.CmbPayMethod.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbPayMethod.Size = New System.Drawing.Size(87, 22)
        Me.CmbPayMethod.TabIndex = 3
        Me.CmbPayMethod.TabStop = False
        '
        'ToEnterNo
        '
        Me.ToEnterNo.EnterMoveNextControl = True
        Me.ToEnterNo.Location = New System.Drawing.Point(11, 13)
        Me.ToEnterNo.Name = "ToEnterNo"
        Me.ToEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ToEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToEnterNo.Size = New System.Drawing.Size(45, 22)
        Me.ToEnterNo.TabIndex = 7
        Me.ToEnterNo.TabStop = False
        '
        'FromEnterNo
        '
        Me.FromEnterNo.EnterMoveNextControl = True
        Me.FromEnterNo.Location = New System.Drawing.Point(92, 13)
        Me.FromEnterNo.Name = "FromEnterNo"
        Me.FromEnterNo.Properties.Appearance.Options.UseTextOptions = True
        Me.FromEnterNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromEnterNo.Size = New System.Drawing.Size(51, 22)
        Me.FromEnterNo.TabIndex = 5
        Me.FromEnterNo.TabStop = False
        '
        'LabelHospitalVisitFatra
        '
        Me.LabelHospitalVisitFatra.Location = New System.Drawing.Point(911, 19)
        Me.LabelHospitalVisitFatra.Name = "LabelHospitalVisitFatra"
        Me.LabelHospitalVisitFatra.Size = New System.Drawing.Size(39, 13)
        Me.LabelHospitalVisitFatra.TabIndex = 0
        Me.LabelHospitalVisitFatra.Text = "الـفـتـرة :"
        '
        'LabelHospitalPayMethod
        '
        Me.LabelHospitalPayMethod.Location = New System.Drawing.Point(724, 19)
        Me.LabelHospitalPayMethod.Name = "LabelHospitalPayMethod"
        Me.LabelHospitalPayMethod.Size = New System.Drawing.Size(65, 13)
        Me.LabelHospitalPayMethod.TabIndex = 2
        Me.LabelHospitalPayMethod.Text = "طريقة الدفع :"
        '
        'LabelHospitalPayType
        '
        Me.LabelHospitalPayType.Location = New System.Drawing.Point(563, 19)
        Me.LabelHospitalPayType.Name = "LabelHospitalPayType"
        Me.LabelHospitalPayType.Size = New System.Drawing.Size(64, 13)
        Me.LabelHospitalPayType.TabIndex = 8
        Me.LabelHospitalPayType.Text = "نوع المعاملة :"
        '
        'LabelHospitalEnterNo
        '
        Me.LabelHospitalEnterNo.Location = New System.Drawing.Point(172, 18)
        Me.LabelHospitalEnterNo.Name = "LabelHospitalEnterNo"
        Me.LabelHospitalEnterNo.Size = New System.Drawing.Size(63, 13)
        Me.LabelHospitalEnterNo.TabIndex = 11
        Me.LabelHospitalEnterNo.Text = "رقـم الـدخـول :"
        '
        'LabelHospitalToEnterNo
        '
        Me.LabelHospitalToEnterNo.Location = New System.Drawing.Point(62, 18)
        Me.LabelHospitalToEnterNo.Name = "LabelHospitalToEnterNo"
        Me.LabelHospitalToEnterNo.Size = New System.Drawing.Size(24, 13)
        Me.LabelHospitalToEnterNo.TabIndex = 6
        Me.LabelHospitalToEnterNo.Text = "إلـى :"
        '
        'LabelHospitalFromEnterNo
        '
        Me.LabelHospitalFromEnterNo.Location = New System.Drawing.Point(147, 18)
        Me.LabelHospitalFromEnterNo.Name = "LabelHospitalFromEnterNo"
        Me.LabelHospitalFromEnterNo.Size = New System.Drawing.Size(19, 13)
        Me.LabelHospitalFromEnterNo.TabIndex = 4
        Me.LabelHospitalFromEnterNo.Text = "من :"
        '
        'LabelItemSar
        '
        Me.LabelItemSar.Location = New System.Drawing.Point(215, 45)
        Me.LabelItemSar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelItemSar.Name = "LabelItemSar"
        Me.LabelItemSar.Size = New System.Drawing.Size(57, 13)
        Me.LabelItemSar.TabIndex = 16
        Me.LabelItemSar.Text = "من رقم قيد :"
        '
        'FromQaidID
        '
        Me.FromQaidID.EnterMoveNextControl = True
        Me.FromQaidID.Location = New System.Drawing.Point(153, 40)
        Me.FromQaidID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FromQaidID.Name = "FromQaidID"
        Me.FromQaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.FromQaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromQaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromQaidID.Size = New System.Drawing.Size(56, 22)
        Me.FromQaidID.TabIndex = 17
        '
        'LabelItemSarJ
        '
        Me.LabelItemSarJ.Location = New System.Drawing.Point(84, 45)
        Me.LabelItemSarJ.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelItemSarJ.Name = "LabelItemSarJ"
        Me.LabelItemSarJ.Size = New System.Drawing.Size(60, 13)
        Me.LabelItemSarJ.TabIndex = 18
        Me.LabelItemSarJ.Text = "إلى رقم قيد :"
        '
        'ToQaidID
        '
        Me.ToQaidID.EnterMoveNextControl = True
        Me.ToQaidID.Location = New System.Drawing.Point(12, 40)
        Me.ToQaidID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ToQaidID.Name = "ToQaidID"
        Me.ToQaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.ToQaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToQaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToQaidID.Size = New System.Drawing.Size(66, 22)
        Me.ToQaidID.TabIndex = 19
        '
        'ChLandPrint
        '
        Me.ChLandPrint.EnterMoveNextControl = True
        Me.ChLandPrint.Location = New System.Drawing.Point(280, 73)
        Me.ChLandPrint.Name = "ChLandPrint"
        Me.ChLandPrint.Properties.AutoWidth = True
        Me.ChLandPrint.Properties.Caption = "طباعة التقرير بالعرض"
        Me.ChLandPrint.Size = New System.Drawing.Size(126, 20)
        Me.ChLandPrint.TabIndex = 0
        '
        'GarmetraAmalState
        '
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(852, 72)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.ReadOnly = True
        Me.GarmetraAmalState.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalState.TabIndex = 23
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.ToolTip = "رقم العملية"
        Me.GarmetraAmalState.Visible = False
        '
        'LabelControl37
        '
        Me.LabelControl37.Location = New System.Drawing.Point(881, 77)
        Me.LabelControl37.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl37.Name = "LabelControl37"
        Me.LabelControl37.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl37.TabIndex = 21
        Me.LabelControl37.Text = "أمــر الـعمـــل :"
        '
        'GarmetraAmalID
        '
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(864, 72)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(12, 22)
        Me.GarmetraAmalID.TabIndex = 22
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.GarmetraAmalID.Visible = False
        '
        'GarmetraAmalName
        '
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(412, 72)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.GarmetraAmalName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalName.Size = New System.Drawing.Size(464, 22)
        Me.GarmetraAmalName.TabIndex = 24
        Me.GarmetraAmalName.Tag = ""
        '
        'OrderByDate
        '
        Me.OrderByDate.EditValue = True
        Me.OrderByDate.EnterMoveNextControl = True
        Me.OrderByDate.Location = New System.Drawing.Point(281, 41)
        Me.OrderByDate.Name = "OrderByDate"
        Me.OrderByDate.Properties.AutoWidth = True
        Me.OrderByDate.Properties.Caption = "ترتيــب حسـب التـاريـــخ"
        Me.OrderByDate.Size = New System.Drawing.Size(125, 20)
        Me.OrderByDate.TabIndex = 15
        '
        'ChShowFatoraDetails
        '
        Me.ChShowFatoraDetails.Location = New System.Drawing.Point(16, 71)
        Me.ChShowFatoraDetails.Name = "ChShowFatoraDetails"
        Me.ChShowFatoraDetails.Properties.AutoWidth = False
        Me.ChShowFatoraDetails.Properties.OffText = "عرض جميع بيانات الأصناف"
        Me.ChShowFatoraDetails.Properties.OnText = "عرض جميع بيانات الأصناف"
        Me.ChShowFatoraDetails.Size = New System.Drawing.Size(219, 24)
        Me.ChShowFatoraDetails.TabIndex = 2
        Me.ChShowFatoraDetails.TabStop = True
        Me.ChShowFatoraDetails.ToolTip = "يعرض أصناف كل الفواتير ويضمها إلى الطباعة المخصصة"
        '
        'ChWaitHarakaOnly
        '
        Me.ChWaitHarakaOnly.Location = New System.Drawing.Point(149, 71)
        Me.ChWaitHarakaOnly.Name = "ChWaitHarakaOnly"
        Me.ChWaitHarakaOnly.Properties.AutoWidth = True
        Me.ChWaitHarakaOnly.Properties.OffText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Properties.OnText = "الحـركـة المعلقة"
        Me.ChWaitHarakaOnly.Size = New System.Drawing.Size(128, 24)
        Me.ChWaitHarakaOnly.TabIndex = 1
        Me.ChWaitHarakaOnly.TabStop = False
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(412, 7)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(464, 22)
        Me.TreeName.TabIndex = 2
        Me.TreeName.Tag = "*"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(881, 45)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "الـعـملـة :"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(672, 45)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl7.TabIndex = 11
        Me.LabelControl7.Text = "من تاريخ :"
        '
        'CurrID
        '
        Me.CurrID.EnterMoveNextControl = True
        Me.CurrID.Location = New System.Drawing.Point(864, 40)
        Me.CurrID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID.Name = "CurrID"
        Me.CurrID.Properties.ReadOnly = True
        Me.CurrID.Size = New System.Drawing.Size(12, 22)
        Me.CurrID.TabIndex = 9
        Me.CurrID.TabStop = False
        Me.CurrID.ToolTip = "رقم العملية"
        Me.CurrID.Visible = False
        '
        'FromDate
        '
        Me.FromDate.EditValue = Nothing
        Me.FromDate.EnterMoveNextControl = True
        Me.FromDate.Location = New System.Drawing.Point(569, 40)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Size = New System.Drawing.Size(97, 22)
        Me.FromDate.TabIndex = 12
        '
        'CurrName
        '
        Me.CurrName.EditValue = "الدينار"
    End Sub

End Class
