<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmDoctor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDoctor))
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_doc_nisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.ContCode = New DevExpress.XtraEditors.SearchLookUpEdit()
        Me.SearchLookUpEdit1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.mobile1 = New DevExpress.XtraEditors.TextEdit()
        Me.lbl_mobile = New DevExpress.XtraEditors.LabelControl()
        Me.Ch_price_exam = New DevExpress.XtraEditors.CheckEdit()
        Me.Ch_price = New DevExpress.XtraEditors.CheckEdit()
        Me.lbl_price_exam = New DevExpress.XtraEditors.LabelControl()
        Me.PriceExamNo = New DevExpress.XtraEditors.TextEdit()
        Me.PriceExamName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.btn_nisba = New DevExpress.XtraEditors.SimpleButton()
        Me.call_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.doc_call_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.PriceNo = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.btn_add_nisba = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.lbl_price = New DevExpress.XtraEditors.LabelControl()
        Me.moraja_day = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.doc_nisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.takhasos = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PriceName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideRight.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.ContCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mobile1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ch_price_exam.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Ch_price.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.call_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.doc_call_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.moraja_day.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.doc_nisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.takhasos.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(354, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(402, 432)
        Me.SideFill.TabIndex = 14
        Me.SideFill.TabStop = False
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(402, 432)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocNo, Me.colDocName, Me.G_doc_nisba})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'colDocNo
        '
        Me.colDocNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocNo.Caption = "رقم الـطـبـيـب / الـفـنـي"
        Me.colDocNo.FieldName = "DocNo"
        Me.colDocNo.MinWidth = 16
        Me.colDocNo.Name = "colDocNo"
        Me.colDocNo.OptionsColumn.AllowEdit = False
        Me.colDocNo.OptionsColumn.AllowFocus = False
        Me.colDocNo.OptionsColumn.ReadOnly = True
        Me.colDocNo.Visible = True
        Me.colDocNo.VisibleIndex = 0
        Me.colDocNo.Width = 122
        '
        'colDocName
        '
        Me.colDocName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocName.Caption = "اسـم الـطـبـيـب / الـفـنـي"
        Me.colDocName.FieldName = "DocName"
        Me.colDocName.MinWidth = 16
        Me.colDocName.Name = "colDocName"
        Me.colDocName.OptionsColumn.AllowEdit = False
        Me.colDocName.OptionsColumn.AllowFocus = False
        Me.colDocName.OptionsColumn.ReadOnly = True
        Me.colDocName.Visible = True
        Me.colDocName.VisibleIndex = 1
        Me.colDocName.Width = 215
        '
        'G_doc_nisba
        '
        Me.G_doc_nisba.AppearanceCell.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.Options.UseTextOptions = True
        Me.G_doc_nisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_doc_nisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_doc_nisba.Caption = "الـنسـبـة"
        Me.G_doc_nisba.FieldName = "DocNisba"
        Me.G_doc_nisba.MinWidth = 17
        Me.G_doc_nisba.Name = "G_doc_nisba"
        Me.G_doc_nisba.OptionsColumn.AllowFocus = False
        Me.G_doc_nisba.OptionsColumn.ReadOnly = True
        Me.G_doc_nisba.Visible = True
        Me.G_doc_nisba.VisibleIndex = 2
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Controls.Add(Me.Group_1)
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(354, 432)
        Me.SideRight.TabIndex = 12
        Me.SideRight.TabStop = False
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.ContCode)
        Me.Group_1.Controls.Add(Me.mobile1)
        Me.Group_1.Controls.Add(Me.lbl_mobile)
        Me.Group_1.Controls.Add(Me.Ch_price_exam)
        Me.Group_1.Controls.Add(Me.Ch_price)
        Me.Group_1.Controls.Add(Me.lbl_price_exam)
        Me.Group_1.Controls.Add(Me.PriceExamNo)
        Me.Group_1.Controls.Add(Me.PriceExamName)
        Me.Group_1.Controls.Add(Me.btn_nisba)
        Me.Group_1.Controls.Add(Me.call_nisba)
        Me.Group_1.Controls.Add(Me.LabelControl10)
        Me.Group_1.Controls.Add(Me.doc_call_nisba)
        Me.Group_1.Controls.Add(Me.LabelControl9)
        Me.Group_1.Controls.Add(Me.PriceNo)
        Me.Group_1.Controls.Add(Me.TreeID)
        Me.Group_1.Controls.Add(Me.LabelControl8)
        Me.Group_1.Controls.Add(Me.btn_add_nisba)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.lbl_price)
        Me.Group_1.Controls.Add(Me.moraja_day)
        Me.Group_1.Controls.Add(Me.LabelControl11)
        Me.Group_1.Controls.Add(Me.LabelControl3)
        Me.Group_1.Controls.Add(Me.doc_nisba)
        Me.Group_1.Controls.Add(Me.LabelControl4)
        Me.Group_1.Controls.Add(Me.takhasos)
        Me.Group_1.Controls.Add(Me.PriceName)
        Me.Group_1.Controls.Add(Me.LabelControl6)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.LabelControl5)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(354, 432)
        Me.Group_1.TabIndex = 0
        '
        'ContCode
        '
        Me.ContCode.Location = New System.Drawing.Point(15, 126)
        Me.ContCode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ContCode.Name = "ContCode"
        Me.ContCode.Properties.AllowFocused = False
        Me.ContCode.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ContCode.Properties.Appearance.Options.UseBackColor = True
        Me.ContCode.Properties.AutoHeight = False
        Me.ContCode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ContCode.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ContCode.Properties.NullText = ""
        Me.ContCode.Properties.PopupFormSize = New System.Drawing.Size(343, 487)
        Me.ContCode.Properties.PopupView = Me.SearchLookUpEdit1View
        Me.ContCode.Properties.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        Me.ContCode.Properties.ShowFooter = False
        Me.ContCode.Size = New System.Drawing.Size(64, 20)
        Me.ContCode.TabIndex = 10
        Me.ContCode.TabStop = False
        '
        'SearchLookUpEdit1View
        '
        Me.SearchLookUpEdit1View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn5, Me.GridColumn6})
        Me.SearchLookUpEdit1View.DetailHeight = 284
        Me.SearchLookUpEdit1View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.SearchLookUpEdit1View.Name = "SearchLookUpEdit1View"
        Me.SearchLookUpEdit1View.OptionsEditForm.PopupEditFormWidth = 686
        Me.SearchLookUpEdit1View.OptionsFind.AlwaysVisible = True
        Me.SearchLookUpEdit1View.OptionsMenu.EnableColumnMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.EnableFooterMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.EnableGroupPanelMenu = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowAddNewSummaryItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.SearchLookUpEdit1View.OptionsMenu.ShowAutoFilterRowItem = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowConditionalFormattingItem = True
        Me.SearchLookUpEdit1View.OptionsMenu.ShowDateTimeGroupIntervalItems = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowGroupSortSummaryItems = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowSplitItem = False
        Me.SearchLookUpEdit1View.OptionsMenu.ShowSummaryItemMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.SearchLookUpEdit1View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SearchLookUpEdit1View.OptionsView.ShowColumnHeaders = False
        Me.SearchLookUpEdit1View.OptionsView.ShowGroupPanel = False
        Me.SearchLookUpEdit1View.OptionsView.ShowIndicator = False
        '
        'GridColumn5
        '
        Me.GridColumn5.AppearanceCell.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn5.AppearanceCell.Options.UseFont = True
        Me.GridColumn5.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn5.AppearanceCell.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn5.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn5.AppearanceHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn5.AppearanceHeader.Options.UseFont = True
        Me.GridColumn5.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn5.AppearanceHeader.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn5.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn5.Caption = "Country"
        Me.GridColumn5.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.GridColumn5.FieldName = "Country"
        Me.GridColumn5.MinWidth = 10
        Me.GridColumn5.Name = "GridColumn5"
        Me.GridColumn5.OptionsColumn.AllowEdit = False
        Me.GridColumn5.OptionsColumn.AllowFocus = False
        Me.GridColumn5.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.AllowMove = False
        Me.GridColumn5.OptionsColumn.AllowShowHide = False
        Me.GridColumn5.OptionsColumn.AllowSize = False
        Me.GridColumn5.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn5.OptionsColumn.FixedWidth = True
        Me.GridColumn5.OptionsColumn.ReadOnly = True
        Me.GridColumn5.Visible = True
        Me.GridColumn5.VisibleIndex = 0
        Me.GridColumn5.Width = 26
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AllowFocused = False
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        Me.RepositoryItemTextEdit1.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'GridColumn6
        '
        Me.GridColumn6.AppearanceCell.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn6.AppearanceCell.Options.UseFont = True
        Me.GridColumn6.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn6.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn6.AppearanceCell.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn6.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn6.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn6.AppearanceHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridColumn6.AppearanceHeader.Options.UseFont = True
        Me.GridColumn6.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn6.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn6.AppearanceHeader.TextOptions.HotkeyPrefix = DevExpress.Utils.HKeyPrefix.None
        Me.GridColumn6.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        Me.GridColumn6.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn6.Caption = "Code"
        Me.GridColumn6.FieldName = "DialingCode"
        Me.GridColumn6.MinWidth = 10
        Me.GridColumn6.Name = "GridColumn6"
        Me.GridColumn6.OptionsColumn.AllowEdit = False
        Me.GridColumn6.OptionsColumn.AllowFocus = False
        Me.GridColumn6.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.AllowIncrementalSearch = False
        Me.GridColumn6.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.AllowMove = False
        Me.GridColumn6.OptionsColumn.AllowShowHide = False
        Me.GridColumn6.OptionsColumn.AllowSize = False
        Me.GridColumn6.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridColumn6.OptionsColumn.FixedWidth = True
        Me.GridColumn6.OptionsColumn.ReadOnly = True
        Me.GridColumn6.Visible = True
        Me.GridColumn6.VisibleIndex = 1
        Me.GridColumn6.Width = 9
        '
        'mobile1
        '
        Me.mobile1.EnterMoveNextControl = True
        Me.mobile1.Location = New System.Drawing.Point(81, 126)
        Me.mobile1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.mobile1.Name = "mobile1"
        Me.mobile1.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.mobile1.Properties.Appearance.Options.UseFont = True
        Me.mobile1.Properties.Appearance.Options.UseTextOptions = True
        Me.mobile1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.mobile1.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mobile1.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.mobile1.Properties.MaxLength = 11
        Me.mobile1.Size = New System.Drawing.Size(144, 20)
        Me.mobile1.TabIndex = 9
        Me.mobile1.Tag = "CLEAR"
        '
        'lbl_mobile
        '
        Me.lbl_mobile.Location = New System.Drawing.Point(231, 130)
        Me.lbl_mobile.Name = "lbl_mobile"
        Me.lbl_mobile.Size = New System.Drawing.Size(67, 13)
        Me.lbl_mobile.TabIndex = 8
        Me.lbl_mobile.Text = "رقم الواتساب :"
        '
        'Ch_price_exam
        '
        Me.Ch_price_exam.Location = New System.Drawing.Point(14, 225)
        Me.Ch_price_exam.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Ch_price_exam.Name = "Ch_price_exam"
        Me.Ch_price_exam.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ch_price_exam.Properties.Appearance.Options.UseFont = True
        Me.Ch_price_exam.Properties.AutoWidth = True
        Me.Ch_price_exam.Properties.Caption = ""
        Me.Ch_price_exam.Size = New System.Drawing.Size(18, 18)
        Me.Ch_price_exam.TabIndex = 21
        Me.Ch_price_exam.TabStop = False
        Me.Ch_price_exam.Tag = "CLEAR"
        '
        'Ch_price
        '
        Me.Ch_price.EditValue = True
        Me.Ch_price.Location = New System.Drawing.Point(14, 192)
        Me.Ch_price.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Ch_price.Name = "Ch_price"
        Me.Ch_price.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ch_price.Properties.Appearance.Options.UseFont = True
        Me.Ch_price.Properties.AutoWidth = True
        Me.Ch_price.Properties.Caption = ""
        Me.Ch_price.Size = New System.Drawing.Size(18, 18)
        Me.Ch_price.TabIndex = 17
        Me.Ch_price.TabStop = False
        Me.Ch_price.Tag = "CLEAR"
        '
        'lbl_price_exam
        '
        Me.lbl_price_exam.Enabled = False
        Me.lbl_price_exam.Location = New System.Drawing.Point(231, 228)
        Me.lbl_price_exam.Name = "lbl_price_exam"
        Me.lbl_price_exam.Size = New System.Drawing.Size(85, 13)
        Me.lbl_price_exam.TabIndex = 18
        Me.lbl_price_exam.Text = "القـائـمة الـسعرية :"
        '
        'PriceExamNo
        '
        Me.PriceExamNo.EnterMoveNextControl = True
        Me.PriceExamNo.Location = New System.Drawing.Point(179, 224)
        Me.PriceExamNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamNo.Name = "PriceExamNo"
        Me.PriceExamNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamNo.Properties.Appearance.Options.UseFont = True
        Me.PriceExamNo.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamNo.Properties.ReadOnly = True
        Me.PriceExamNo.Size = New System.Drawing.Size(46, 20)
        Me.PriceExamNo.TabIndex = 19
        Me.PriceExamNo.Tag = "CLEAR"
        Me.PriceExamNo.TabStop = False
        Me.PriceExamNo.Visible = False
        '
        'PriceExamName
        '
        Me.PriceExamName.Enabled = False
        Me.PriceExamName.EnterMoveNextControl = True
        Me.PriceExamName.Location = New System.Drawing.Point(34, 224)
        Me.PriceExamName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceExamName.Name = "PriceExamName"
        Me.PriceExamName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceExamName.Properties.Appearance.Options.UseFont = True
        Me.PriceExamName.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceExamName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceExamName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.PriceExamName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceExamName.Properties.ImmediatePopup = True
        Me.PriceExamName.Properties.MaxLength = 50
        Me.PriceExamName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PriceExamName.Size = New System.Drawing.Size(191, 20)
        Me.PriceExamName.TabIndex = 20
        Me.PriceExamName.Tag = "CLEAR"
        '
        'btn_nisba
        '
        Me.btn_nisba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btn_nisba.ImageOptions.SvgImage = CType(resources.GetObject("btn_nisba.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_nisba.Location = New System.Drawing.Point(93, 253)
        Me.btn_nisba.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btn_nisba.Name = "btn_nisba"
        Me.btn_nisba.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_nisba.Size = New System.Drawing.Size(32, 32)
        Me.btn_nisba.TabIndex = 24
        Me.btn_nisba.TabStop = False
        '
        'call_nisba
        '
        Me.call_nisba.EnterMoveNextControl = True
        Me.call_nisba.Location = New System.Drawing.Point(15, 332)
        Me.call_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.call_nisba.Name = "CallNisba"
        Me.call_nisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.call_nisba.Properties.Appearance.Options.UseFont = True
        Me.call_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.call_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.call_nisba.Size = New System.Drawing.Size(94, 20)
        Me.call_nisba.TabIndex = 28
        Me.call_nisba.Tag = "CLEAR"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(115, 336)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(182, 13)
        Me.LabelControl10.TabIndex = 27
        Me.LabelControl10.Text = "نسبة الزيادة على الحـالة عند الإستدعاء :"
        '
        'doc_call_nisba
        '
        Me.doc_call_nisba.EnterMoveNextControl = True
        Me.doc_call_nisba.Location = New System.Drawing.Point(15, 295)
        Me.doc_call_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.doc_call_nisba.Name = "DocCallNisba"
        Me.doc_call_nisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.doc_call_nisba.Properties.Appearance.Options.UseFont = True
        Me.doc_call_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.doc_call_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.doc_call_nisba.Size = New System.Drawing.Size(94, 20)
        Me.doc_call_nisba.TabIndex = 26
        Me.doc_call_nisba.Tag = "CLEAR"
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(115, 299)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(167, 13)
        Me.LabelControl9.TabIndex = 25
        Me.LabelControl9.Text = "نسبة الزيادة للدكتور عند الإستدعاء :"
        '
        'PriceNo
        '
        Me.PriceNo.EnterMoveNextControl = True
        Me.PriceNo.Location = New System.Drawing.Point(179, 191)
        Me.PriceNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceNo.Name = "PriceNo"
        Me.PriceNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceNo.Properties.Appearance.Options.UseFont = True
        Me.PriceNo.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceNo.Properties.ReadOnly = True
        Me.PriceNo.Size = New System.Drawing.Size(46, 20)
        Me.PriceNo.TabIndex = 15
        Me.PriceNo.Tag = "CLEAR"
        Me.PriceNo.TabStop = False
        Me.PriceNo.Visible = False
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(15, 29)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.TreeID.Properties.Appearance.Options.UseFont = True
        Me.TreeID.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(64, 20)
        Me.TreeID.TabIndex = 3
        Me.TreeID.Tag = "CLEAR"
        Me.TreeID.TabStop = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(85, 33)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(61, 13)
        Me.LabelControl8.TabIndex = 2
        Me.LabelControl8.Text = "رقـم الـدلـيـل :"
        '
        'btn_add_nisba
        '
        Me.btn_add_nisba.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btn_add_nisba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btn_add_nisba.ImageOptions.SvgImage = CType(resources.GetObject("btn_add_nisba.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_add_nisba.Location = New System.Drawing.Point(38, 384)
        Me.btn_add_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btn_add_nisba.Name = "btn_add_nisba"
        Me.btn_add_nisba.Size = New System.Drawing.Size(260, 32)
        Me.btn_add_nisba.TabIndex = 29
        Me.btn_add_nisba.TabStop = False
        Me.btn_add_nisba.Text = "تـحـديـد نـسـبـة الـطـبـيـب / الـفـنـي حـسـب الـخـدمـة"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(231, 99)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl1.TabIndex = 6
        Me.LabelControl1.Text = "الـتـخـصـص :"
        '
        'lbl_price
        '
        Me.lbl_price.Location = New System.Drawing.Point(231, 195)
        Me.lbl_price.Name = "lbl_price"
        Me.lbl_price.Size = New System.Drawing.Size(84, 13)
        Me.lbl_price.TabIndex = 14
        Me.lbl_price.Text = "الـفـئـة الـسـعـريـة :"
        '
        'moraja_day
        '
        Me.moraja_day.EnterMoveNextControl = True
        Me.moraja_day.Location = New System.Drawing.Point(131, 157)
        Me.moraja_day.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.moraja_day.Name = "MorajaDay"
        Me.moraja_day.Properties.Appearance.Options.UseTextOptions = True
        Me.moraja_day.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.moraja_day.Size = New System.Drawing.Size(94, 20)
        Me.moraja_day.TabIndex = 12
        Me.moraja_day.Tag = "CLEAR"
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(76, 161)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl11.TabIndex = 13
        Me.LabelControl11.Text = "يـوم / أيـام"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(231, 161)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(67, 13)
        Me.LabelControl3.TabIndex = 11
        Me.LabelControl3.Text = "فترة المراجعة :"
        '
        'doc_nisba
        '
        Me.doc_nisba.EnterMoveNextControl = True
        Me.doc_nisba.Location = New System.Drawing.Point(131, 259)
        Me.doc_nisba.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.doc_nisba.Name = "DocNisba"
        Me.doc_nisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.doc_nisba.Properties.Appearance.Options.UseFont = True
        Me.doc_nisba.Properties.Appearance.Options.UseTextOptions = True
        Me.doc_nisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.doc_nisba.Size = New System.Drawing.Size(94, 20)
        Me.doc_nisba.TabIndex = 23
        Me.doc_nisba.Tag = "CLEAR"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(231, 263)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(76, 13)
        Me.LabelControl4.TabIndex = 22
        Me.LabelControl4.Text = "حـصـة الـطبـيـب :"
        '
        'takhasos
        '
        Me.takhasos.EnterMoveNextControl = True
        Me.takhasos.Location = New System.Drawing.Point(15, 95)
        Me.takhasos.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.takhasos.Name = "Takhasos"
        Me.takhasos.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.takhasos.Properties.Appearance.Options.UseFont = True
        Me.takhasos.Properties.Appearance.Options.UseTextOptions = True
        Me.takhasos.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.takhasos.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.takhasos.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.takhasos.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.takhasos.Properties.MaxLength = 50
        Me.takhasos.Size = New System.Drawing.Size(210, 20)
        Me.takhasos.TabIndex = 7
        Me.takhasos.Tag = "CLEAR"
        '
        'PriceName
        '
        Me.PriceName.EnterMoveNextControl = True
        Me.PriceName.Location = New System.Drawing.Point(34, 191)
        Me.PriceName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PriceName.Name = "PriceName"
        Me.PriceName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.PriceName.Properties.Appearance.Options.UseFont = True
        Me.PriceName.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.PriceName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PriceName.Properties.MaxLength = 50
        Me.PriceName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PriceName.Size = New System.Drawing.Size(191, 20)
        Me.PriceName.TabIndex = 16
        Me.PriceName.Tag = "CLEAR"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(231, 70)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(113, 13)
        Me.LabelControl6.TabIndex = 4
        Me.LabelControl6.Text = "اسـم الـطـبـيـب / الـفـنـي :"
        '
        'DocNo
        '
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(156, 29)
        Me.DocNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocNo.Name = "DocNo"
        Me.DocNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.DocNo.Properties.Appearance.Options.UseFont = True
        Me.DocNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocNo.Properties.ReadOnly = True
        Me.DocNo.Size = New System.Drawing.Size(69, 20)
        Me.DocNo.TabIndex = 1
        Me.DocNo.TabStop = False
        Me.DocNo.Tag = "CLEAR"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(231, 33)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(111, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "رقـم الـطـبـيـب / الـفـنـي :"
        '
        'DocName
        '
        Me.DocName.EnterMoveNextControl = True
        Me.DocName.Location = New System.Drawing.Point(15, 66)
        Me.DocName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.DocName.Properties.Appearance.Options.UseFont = True
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.ImmediatePopup = True
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Size = New System.Drawing.Size(210, 20)
        Me.DocName.TabIndex = 5
        Me.DocName.Tag = "CLEAR"
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 432)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(759, 54)
        Me.SideBottom.TabIndex = 11
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(759, 54)
        Me.PanelControl1.TabIndex = 11
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(517, 2)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(60, 50)
        Me.BtnPrint.TabIndex = 12
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طـبـاعـة (F2)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(577, 2)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(60, 50)
        Me.BtnNew.TabIndex = 11
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جـديـد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(637, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(60, 50)
        Me.BtnDelete.TabIndex = 10
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حـذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(697, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(756, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 432)
        Me.SideLeft.TabIndex = 13
        Me.SideLeft.TabStop = False
        '
        'FrmDoctor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(759, 486)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "FrmDoctor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الأطـبـاء والـفـنـيـون"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideRight.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.ContCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchLookUpEdit1View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mobile1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ch_price_exam.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Ch_price.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceExamName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.call_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.doc_call_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.moraja_day.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.doc_nisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.takhasos.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btn_add_nisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lbl_price As DevExpress.XtraEditors.LabelControl
    Friend WithEvents doc_nisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents takhasos As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PriceName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_doc_nisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents moraja_day As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Ch_price_exam As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Ch_price As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lbl_price_exam As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceExamNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PriceExamName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents btn_nisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents call_nisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents doc_call_nisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ContCode As DevExpress.XtraEditors.SearchLookUpEdit
    Friend WithEvents SearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents mobile1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lbl_mobile As DevExpress.XtraEditors.LabelControl
End Class
