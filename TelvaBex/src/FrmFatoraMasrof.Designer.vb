<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFatoraMasrof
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFatoraMasrof))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupSetCost = New DevExpress.XtraEditors.GroupControl()
        Me.BtnAddFatoraMasrof = New DevExpress.XtraEditors.SimpleButton()
        Me.FatoraMasrofSetType = New DevExpress.XtraEditors.ToggleSwitch()
        Me.BtnSetFatoraMasrof = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCostumPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TotalFatoraMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEsalID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_ma = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_da = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEsalNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupFatoraShra = New DevExpress.XtraEditors.GroupControl()
        Me.BtnAddFatoraShra = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTalabyaID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.COLFatoraAlkhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraAlsafy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentWait = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName_Mandob = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colShippingComName = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupSetCost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSetCost.SuspendLayout()
        CType(Me.FatoraMasrofSetType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalFatoraMasrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupFatoraShra, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupFatoraShra.SuspendLayout()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupSetCost)
        Me.GroupControl1.Controls.Add(Me.BtnCostumPrint)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.TotalFatoraMasrof)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(779, 64)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "مصروفات الـفــاتورة"
        '
        'GroupSetCost
        '
        Me.GroupSetCost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupSetCost.Controls.Add(Me.BtnAddFatoraMasrof)
        Me.GroupSetCost.Controls.Add(Me.FatoraMasrofSetType)
        Me.GroupSetCost.Controls.Add(Me.BtnSetFatoraMasrof)
        Me.GroupSetCost.Location = New System.Drawing.Point(53, 23)
        Me.GroupSetCost.Name = "GroupSetCost"
        Me.GroupSetCost.ShowCaption = False
        Me.GroupSetCost.Size = New System.Drawing.Size(498, 40)
        Me.GroupSetCost.TabIndex = 1
        '
        'BtnAddFatoraMasrof
        '
        Me.BtnAddFatoraMasrof.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnAddFatoraMasrof.Appearance.Options.UseFont = True
        Me.BtnAddFatoraMasrof.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddFatoraMasrof.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddFatoraMasrof.Location = New System.Drawing.Point(376, 4)
        Me.BtnAddFatoraMasrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnAddFatoraMasrof.Name = "BtnAddFatoraMasrof"
        Me.BtnAddFatoraMasrof.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddFatoraMasrof.Size = New System.Drawing.Size(119, 34)
        Me.BtnAddFatoraMasrof.TabIndex = 36
        Me.BtnAddFatoraMasrof.Text = "اضافة مصروف"
        '
        'FatoraMasrofSetType
        '
        Me.FatoraMasrofSetType.Location = New System.Drawing.Point(3, 9)
        Me.FatoraMasrofSetType.Name = "FatoraMasrofSetType"
        Me.FatoraMasrofSetType.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FatoraMasrofSetType.Properties.Appearance.Options.UseFont = True
        Me.FatoraMasrofSetType.Properties.AutoWidth = True
        Me.FatoraMasrofSetType.Properties.OffText = "تـوزيع المصروفات عـلي إجمالي الكمية"
        Me.FatoraMasrofSetType.Properties.OnText = "تـوزيع المصروفات عـلي إجمالي الكمية"
        Me.FatoraMasrofSetType.Size = New System.Drawing.Size(243, 24)
        Me.FatoraMasrofSetType.TabIndex = 0
        '
        'BtnSetFatoraMasrof
        '
        Me.BtnSetFatoraMasrof.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnSetFatoraMasrof.Appearance.Options.UseFont = True
        Me.BtnSetFatoraMasrof.ImageOptions.SvgImage = CType(resources.GetObject("BtnSetFatoraMasrof.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSetFatoraMasrof.Location = New System.Drawing.Point(247, 4)
        Me.BtnSetFatoraMasrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnSetFatoraMasrof.Name = "BtnSetFatoraMasrof"
        Me.BtnSetFatoraMasrof.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSetFatoraMasrof.Size = New System.Drawing.Size(130, 34)
        Me.BtnSetFatoraMasrof.TabIndex = 37
        Me.BtnSetFatoraMasrof.Text = "توزيع المصروفات"
        '
        'BtnCostumPrint
        '
        Me.BtnCostumPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCostumPrint.Appearance.Options.UseFont = True
        Me.BtnCostumPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCostumPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnCostumPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCostumPrint.Location = New System.Drawing.Point(3, 23)
        Me.BtnCostumPrint.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnCostumPrint.Name = "BtnCostumPrint"
        Me.BtnCostumPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCostumPrint.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnCostumPrint.Size = New System.Drawing.Size(47, 40)
        Me.BtnCostumPrint.TabIndex = 154
        Me.BtnCostumPrint.TabStop = False
        Me.BtnCostumPrint.ToolTip = "طباعة مصروفات الفاتورة"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(673, 36)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(94, 15)
        Me.LabelControl1.TabIndex = 39
        Me.LabelControl1.Text = "إجمالي المصاريف :"
        '
        'TotalFatoraMasrof
        '
        Me.TotalFatoraMasrof.Location = New System.Drawing.Point(552, 31)
        Me.TotalFatoraMasrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalFatoraMasrof.Name = "TotalFatoraMasrof"
        Me.TotalFatoraMasrof.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TotalFatoraMasrof.Properties.Appearance.Options.UseFont = True
        Me.TotalFatoraMasrof.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalFatoraMasrof.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalFatoraMasrof.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalFatoraMasrof.Properties.ReadOnly = True
        Me.TotalFatoraMasrof.Size = New System.Drawing.Size(115, 24)
        Me.TotalFatoraMasrof.TabIndex = 38
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 64)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(779, 439)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEsalID, Me.colTreeID_ma, Me.colTreeName_ma, Me.colTreeID_da, Me.colTreeName_da, Me.colEsalAlQema, Me.colEsalAlkhasm, Me.colEsalNote, Me.colUserID, Me.colUserName, Me.colDocumentType})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colEsalID
        '
        Me.colEsalID.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalID.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalID.Caption = "رقم الإيصال"
        Me.colEsalID.FieldName = "EsalID"
        Me.colEsalID.Name = "colEsalID"
        Me.colEsalID.OptionsColumn.AllowFocus = False
        Me.colEsalID.Visible = True
        Me.colEsalID.VisibleIndex = 0
        Me.colEsalID.Width = 65
        '
        'colTreeID_ma
        '
        Me.colTreeID_ma.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID_ma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_ma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_ma.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID_ma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_ma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_ma.Caption = "TreeID_ma"
        Me.colTreeID_ma.FieldName = "TreeID_ma"
        Me.colTreeID_ma.Name = "colTreeID_ma"
        Me.colTreeID_ma.OptionsColumn.AllowFocus = False
        Me.colTreeID_ma.OptionsColumn.AllowShowHide = False
        Me.colTreeID_ma.Width = 48
        '
        'colTreeName_ma
        '
        Me.colTreeName_ma.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_ma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_ma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_ma.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_ma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_ma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_ma.Caption = "اسم الحساب المدين"
        Me.colTreeName_ma.FieldName = "TreeName_ma"
        Me.colTreeName_ma.Name = "colTreeName_ma"
        Me.colTreeName_ma.OptionsColumn.AllowFocus = False
        Me.colTreeName_ma.Visible = True
        Me.colTreeName_ma.VisibleIndex = 1
        Me.colTreeName_ma.Width = 148
        '
        'colTreeID_da
        '
        Me.colTreeID_da.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID_da.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_da.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_da.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID_da.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID_da.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID_da.Caption = "TreeID_da"
        Me.colTreeID_da.FieldName = "TreeID_da"
        Me.colTreeID_da.Name = "colTreeID_da"
        Me.colTreeID_da.OptionsColumn.AllowFocus = False
        Me.colTreeID_da.OptionsColumn.AllowShowHide = False
        Me.colTreeID_da.Width = 99
        '
        'colTreeName_da
        '
        Me.colTreeName_da.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_da.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_da.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_da.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_da.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_da.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_da.Caption = "اسم الحساب الدائن"
        Me.colTreeName_da.FieldName = "TreeName_da"
        Me.colTreeName_da.Name = "colTreeName_da"
        Me.colTreeName_da.OptionsColumn.AllowFocus = False
        Me.colTreeName_da.Visible = True
        Me.colTreeName_da.VisibleIndex = 2
        Me.colTreeName_da.Width = 136
        '
        'colEsalAlQema
        '
        Me.colEsalAlQema.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalAlQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalAlQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlQema.Caption = "القيمة"
        Me.colEsalAlQema.FieldName = "CurrEsalAlQema"
        Me.colEsalAlQema.Name = "colEsalAlQema"
        Me.colEsalAlQema.OptionsColumn.AllowFocus = False
        Me.colEsalAlQema.Visible = True
        Me.colEsalAlQema.VisibleIndex = 3
        Me.colEsalAlQema.Width = 87
        '
        'colEsalAlkhasm
        '
        Me.colEsalAlkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalAlkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalAlkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalAlkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalAlkhasm.Caption = "الخصم"
        Me.colEsalAlkhasm.FieldName = "CurrEsalAlkhasm"
        Me.colEsalAlkhasm.Name = "colEsalAlkhasm"
        Me.colEsalAlkhasm.OptionsColumn.AllowFocus = False
        Me.colEsalAlkhasm.Visible = True
        Me.colEsalAlkhasm.VisibleIndex = 4
        Me.colEsalAlkhasm.Width = 87
        '
        'colEsalNote
        '
        Me.colEsalNote.AppearanceCell.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colEsalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEsalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEsalNote.Caption = "البيـان"
        Me.colEsalNote.FieldName = "EsalNote"
        Me.colEsalNote.Name = "colEsalNote"
        Me.colEsalNote.OptionsColumn.AllowFocus = False
        Me.colEsalNote.Visible = True
        Me.colEsalNote.VisibleIndex = 6
        Me.colEsalNote.Width = 98
        '
        'colUserID
        '
        Me.colUserID.AppearanceCell.Options.UseTextOptions = True
        Me.colUserID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.Caption = "UserID"
        Me.colUserID.FieldName = "UserID"
        Me.colUserID.Name = "colUserID"
        Me.colUserID.OptionsColumn.AllowFocus = False
        Me.colUserID.OptionsColumn.AllowShowHide = False
        Me.colUserID.Width = 67
        '
        'colUserName
        '
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.Caption = "اسم المستخدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 5
        Me.colUserName.Width = 108
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        '
        'GroupFatoraShra
        '
        Me.GroupFatoraShra.Controls.Add(Me.BtnAddFatoraShra)
        Me.GroupFatoraShra.Controls.Add(Me.GridControl2)
        Me.GroupFatoraShra.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupFatoraShra.Location = New System.Drawing.Point(0, 299)
        Me.GroupFatoraShra.Name = "GroupFatoraShra"
        Me.GroupFatoraShra.Size = New System.Drawing.Size(779, 204)
        Me.GroupFatoraShra.TabIndex = 2
        Me.GroupFatoraShra.Text = "فواتير المشتريات "
        Me.GroupFatoraShra.Visible = False
        '
        'BtnAddFatoraShra
        '
        Me.BtnAddFatoraShra.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddFatoraShra.Appearance.Options.UseFont = True
        Me.BtnAddFatoraShra.ImageOptions.Image = CType(resources.GetObject("BtnAddFatoraShra.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAddFatoraShra.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddFatoraShra.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnAddFatoraShra.Location = New System.Drawing.Point(753, 23)
        Me.BtnAddFatoraShra.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddFatoraShra.Name = "BtnAddFatoraShra"
        Me.BtnAddFatoraShra.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddFatoraShra.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddFatoraShra.Size = New System.Drawing.Size(24, 24)
        Me.BtnAddFatoraShra.TabIndex = 155
        Me.BtnAddFatoraShra.TabStop = False
        Me.BtnAddFatoraShra.ToolTip = "إضافة فواتير المشتريات"
        '
        'GridControl2
        '
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.Location = New System.Drawing.Point(2, 22)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(775, 180)
        Me.GridControl2.TabIndex = 156
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colTalabyaID, Me.colTreeID, Me.colTreeName, Me.colFatoraTotal, Me.COLFatoraAlkhasm, Me.colFatoraAlsafy, Me.GridColumn1, Me.GridColumn2, Me.colFatoraNote, Me.colDocumentWait, Me.colFatoraType, Me.colTreeName_Mandob, Me.colShippingComName})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsPrint.PrintDetails = True
        Me.GridView2.OptionsPrint.PrintFilterInfo = True
        Me.GridView2.OptionsPrint.PrintPreview = True
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "رقم الفاتورة"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 83
        '
        'colTalabyaID
        '
        Me.colTalabyaID.AppearanceCell.Options.UseTextOptions = True
        Me.colTalabyaID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTalabyaID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTalabyaID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTalabyaID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTalabyaID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTalabyaID.Caption = "رقم الطلبية"
        Me.colTalabyaID.FieldName = "TalabyaID"
        Me.colTalabyaID.Name = "colTalabyaID"
        Me.colTalabyaID.OptionsColumn.AllowFocus = False
        Me.colTalabyaID.OptionsColumn.ReadOnly = True
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.Caption = "TreeID"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 48
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 1
        Me.colTreeName.Width = 222
        '
        'colFatoraTotal
        '
        Me.colFatoraTotal.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.Caption = "الإجمالي"
        Me.colFatoraTotal.FieldName = "CurrFatoraTotal"
        Me.colFatoraTotal.Name = "colFatoraTotal"
        Me.colFatoraTotal.OptionsColumn.AllowFocus = False
        Me.colFatoraTotal.OptionsColumn.ReadOnly = True
        Me.colFatoraTotal.Visible = True
        Me.colFatoraTotal.VisibleIndex = 2
        Me.colFatoraTotal.Width = 99
        '
        'COLFatoraAlkhasm
        '
        Me.COLFatoraAlkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.COLFatoraAlkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.COLFatoraAlkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.COLFatoraAlkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.COLFatoraAlkhasm.Caption = "الخصم"
        Me.COLFatoraAlkhasm.FieldName = "CurrFatoraAlkhasm"
        Me.COLFatoraAlkhasm.Name = "COLFatoraAlkhasm"
        Me.COLFatoraAlkhasm.OptionsColumn.AllowFocus = False
        Me.COLFatoraAlkhasm.OptionsColumn.ReadOnly = True
        Me.COLFatoraAlkhasm.Visible = True
        Me.COLFatoraAlkhasm.VisibleIndex = 3
        Me.COLFatoraAlkhasm.Width = 85
        '
        'colFatoraAlsafy
        '
        Me.colFatoraAlsafy.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.Caption = "الصافي"
        Me.colFatoraAlsafy.FieldName = "CurrFatoraAlsafy"
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.OptionsColumn.AllowFocus = False
        Me.colFatoraAlsafy.OptionsColumn.ReadOnly = True
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 4
        Me.colFatoraAlsafy.Width = 88
        '
        'GridColumn1
        '
        Me.GridColumn1.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn1.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn1.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn1.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn1.Caption = "UserID"
        Me.GridColumn1.FieldName = "UserID"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.OptionsColumn.AllowFocus = False
        Me.GridColumn1.OptionsColumn.AllowShowHide = False
        Me.GridColumn1.OptionsColumn.ReadOnly = True
        Me.GridColumn1.Width = 67
        '
        'GridColumn2
        '
        Me.GridColumn2.AppearanceCell.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn2.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridColumn2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridColumn2.Caption = "اسم المستخدم"
        Me.GridColumn2.FieldName = "UserName"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.OptionsColumn.AllowFocus = False
        Me.GridColumn2.OptionsColumn.ReadOnly = True
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 5
        Me.GridColumn2.Width = 99
        '
        'colFatoraNote
        '
        Me.colFatoraNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.Caption = "ملاحظات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.OptionsColumn.AllowFocus = False
        Me.colFatoraNote.OptionsColumn.ReadOnly = True
        Me.colFatoraNote.Width = 76
        '
        'colDocumentWait
        '
        Me.colDocumentWait.Caption = "DocumentWait"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        '
        'colFatoraType
        '
        Me.colFatoraType.Caption = "FatoraType"
        Me.colFatoraType.FieldName = "FatoraType"
        Me.colFatoraType.Name = "colFatoraType"
        Me.colFatoraType.OptionsColumn.AllowFocus = False
        Me.colFatoraType.OptionsColumn.AllowShowHide = False
        Me.colFatoraType.OptionsColumn.ReadOnly = True
        '
        'colTreeName_Mandob
        '
        Me.colTreeName_Mandob.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.Caption = "المندوب"
        Me.colTreeName_Mandob.FieldName = "TreeName_Mandob"
        Me.colTreeName_Mandob.Name = "colTreeName_Mandob"
        Me.colTreeName_Mandob.OptionsColumn.AllowFocus = False
        Me.colTreeName_Mandob.OptionsColumn.ReadOnly = True
        '
        'colShippingComName
        '
        Me.colShippingComName.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.Caption = "شركة الشخن"
        Me.colShippingComName.FieldName = "ShippingComName"
        Me.colShippingComName.Name = "colShippingComName"
        Me.colShippingComName.OptionsColumn.AllowFocus = False
        Me.colShippingComName.OptionsColumn.ReadOnly = True
        '
        'FrmFatoraMasrof
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 503)
        Me.Controls.Add(Me.GroupFatoraShra)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmFatoraMasrof"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الإيصالات"
        Me.Text = "مصروفات الـفــاتورة"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.GroupSetCost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSetCost.ResumeLayout(False)
        Me.GroupSetCost.PerformLayout()
        CType(Me.FatoraMasrofSetType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalFatoraMasrof.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupFatoraShra, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupFatoraShra.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colEsalID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_ma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID_da As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_da As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID_ma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEsalAlQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEsalNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents colEsalAlkhasm As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TotalFatoraMasrof As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSetFatoraMasrof As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddFatoraMasrof As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FatoraMasrofSetType As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents BtnCostumPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupSetCost As DevExpress.XtraEditors.GroupControl
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupFatoraShra As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnAddFatoraShra As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTalabyaID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents COLFatoraAlkhasm As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraAlsafy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentWait As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_Mandob As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colShippingComName As DevExpress.XtraGrid.Columns.GridColumn
End Class
