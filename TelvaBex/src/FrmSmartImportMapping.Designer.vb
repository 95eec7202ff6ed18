<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSmartImportMapping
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSmartImportMapping))
        Me.LblHint = New DevExpress.XtraEditors.LabelControl()
        Me.PanelOptions = New DevExpress.XtraEditors.PanelControl()
        Me.LblSkipped = New DevExpress.XtraEditors.LabelControl()
        Me.ChkFirstRowHeader = New DevExpress.XtraEditors.CheckEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSourceHeader = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSample = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepSample = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.colTarget = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepTarget = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.GroupPreview = New DevExpress.XtraEditors.GroupControl()
        Me.GridPreview = New DevExpress.XtraGrid.GridControl()
        Me.ViewPreview = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.ChkRemember = New DevExpress.XtraEditors.CheckEdit()
        Me.BtnOk = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PanelOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelOptions.SuspendLayout()
        CType(Me.ChkFirstRowHeader.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepSample, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepTarget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupPreview.SuspendLayout()
        CType(Me.GridPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.ChkRemember.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblHint
        '
        Me.LblHint.Appearance.Options.UseTextOptions = True
        Me.LblHint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblHint.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblHint.Location = New System.Drawing.Point(0, 0)
        Me.LblHint.Name = "LblHint"
        Me.LblHint.Padding = New System.Windows.Forms.Padding(6)
        Me.LblHint.Size = New System.Drawing.Size(860, 44)
        Me.LblHint.TabIndex = 0
        Me.LblHint.Text = "اختر لكل عمود في الملف ما يقابله في سيلا، أو «تجاهل» للأعمدة التي لا تريد استيراده" &
    "ا."
        '
        'PanelOptions
        '
        Me.PanelOptions.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelOptions.Controls.Add(Me.LblSkipped)
        Me.PanelOptions.Controls.Add(Me.ChkFirstRowHeader)
        Me.PanelOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelOptions.Location = New System.Drawing.Point(0, 44)
        Me.PanelOptions.Name = "PanelOptions"
        Me.PanelOptions.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.PanelOptions.Size = New System.Drawing.Size(860, 36)
        Me.PanelOptions.TabIndex = 1
        '
        'LblSkipped
        '
        Me.LblSkipped.Appearance.Options.UseTextOptions = True
        Me.LblSkipped.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSkipped.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSkipped.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSkipped.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSkipped.Location = New System.Drawing.Point(6, 2)
        Me.LblSkipped.Name = "LblSkipped"
        Me.LblSkipped.Size = New System.Drawing.Size(588, 32)
        Me.LblSkipped.TabIndex = 1
        '
        'ChkFirstRowHeader
        '
        Me.ChkFirstRowHeader.Dock = System.Windows.Forms.DockStyle.Right
        Me.ChkFirstRowHeader.Location = New System.Drawing.Point(594, 2)
        Me.ChkFirstRowHeader.Name = "ChkFirstRowHeader"
        Me.ChkFirstRowHeader.Properties.AutoHeight = False
        Me.ChkFirstRowHeader.Properties.Caption = "الصف الأول عناوين الأعمدة"
        Me.ChkFirstRowHeader.Size = New System.Drawing.Size(260, 32)
        Me.ChkFirstRowHeader.TabIndex = 0
        Me.ChkFirstRowHeader.ToolTip = "اختر «نعم» إذا كان أول صف في الملف أسماء أعمدة لا بيانات؛ يُعاد الربط فورًا."
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 80)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepTarget, Me.RepSample})
        Me.GridControl1.Size = New System.Drawing.Size(860, 285)
        Me.GridControl1.TabIndex = 2
        Me.GridControl1.ToolTipController = Me.ToolTipController1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSourceHeader, Me.colContent, Me.colSample, Me.colTarget})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.RowHeight = 28
        '
        'colSourceHeader
        '
        Me.colSourceHeader.Caption = "عمود الملف"
        Me.colSourceHeader.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceHeader.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceHeader.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceHeader.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceHeader.FieldName = "SourceHeader"
        Me.colSourceHeader.MinWidth = 140
        Me.colSourceHeader.Name = "colSourceHeader"
        Me.colSourceHeader.OptionsColumn.AllowEdit = False
        Me.colSourceHeader.Visible = True
        Me.colSourceHeader.VisibleIndex = 0
        Me.colSourceHeader.Width = 180
        '
        'colContent
        '
        Me.colContent.Caption = "المحتوى"
        Me.colContent.AppearanceCell.Options.UseTextOptions = True
        Me.colContent.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContent.AppearanceHeader.Options.UseTextOptions = True
        Me.colContent.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContent.FieldName = "Content"
        Me.colContent.MinWidth = 120
        Me.colContent.Name = "colContent"
        Me.colContent.OptionsColumn.AllowEdit = False
        Me.colContent.Visible = True
        Me.colContent.VisibleIndex = 1
        Me.colContent.Width = 150
        '
        'colSample
        '
        Me.colSample.Caption = "مثال"
        Me.colSample.AppearanceCell.Options.UseTextOptions = True
        Me.colSample.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSample.AppearanceHeader.Options.UseTextOptions = True
        Me.colSample.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSample.ColumnEdit = Me.RepSample
        Me.colSample.FieldName = "Sample"
        Me.colSample.MinWidth = 150
        Me.colSample.Name = "colSample"
        Me.colSample.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.colSample.Visible = True
        Me.colSample.VisibleIndex = 2
        Me.colSample.Width = 250
        '
        'RepSample
        '
        Me.RepSample.AutoHeight = False
        Dim EditorButton1 As DevExpress.XtraEditors.Controls.EditorButton = New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        EditorButton1.ImageOptions.SvgImage = CType(resources.GetObject("RepSample.Buttons0.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditorButton1.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        EditorButton1.ToolTip = "مثال آخر من العمود نفسه"
        Me.RepSample.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {EditorButton1})
        Me.RepSample.Name = "RepSample"
        Me.RepSample.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'colTarget
        '
        Me.colTarget.Caption = "يقابل في سيلا"
        Me.colTarget.AppearanceCell.Options.UseTextOptions = True
        Me.colTarget.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTarget.AppearanceHeader.Options.UseTextOptions = True
        Me.colTarget.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTarget.ColumnEdit = Me.RepTarget
        Me.colTarget.FieldName = "Target"
        Me.colTarget.MinWidth = 180
        Me.colTarget.Name = "colTarget"
        Me.colTarget.Visible = True
        Me.colTarget.VisibleIndex = 3
        Me.colTarget.Width = 260
        '
        'RepTarget
        '
        Me.RepTarget.Appearance.Options.UseTextOptions = True
        Me.RepTarget.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RepTarget.AutoHeight = False
        Me.RepTarget.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepTarget.DisplayMember = "Caption"
        Me.RepTarget.Name = "RepTarget"
        Me.RepTarget.NullText = "— تجاهل —"
        Me.RepTarget.ShowFooter = False
        Me.RepTarget.ShowHeader = False
        Me.RepTarget.ValueMember = "FieldName"
        '
        'GroupPreview
        '
        Me.GroupPreview.Controls.Add(Me.GridPreview)
        Me.GroupPreview.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupPreview.Location = New System.Drawing.Point(0, 365)
        Me.GroupPreview.Name = "GroupPreview"
        Me.GroupPreview.Size = New System.Drawing.Size(860, 210)
        Me.GroupPreview.TabIndex = 3
        Me.GroupPreview.Text = "معاينة أول أسطر الملف كما ستُقرأ"
        '
        'GridPreview
        '
        Me.GridPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridPreview.Location = New System.Drawing.Point(2, 23)
        Me.GridPreview.MainView = Me.ViewPreview
        Me.GridPreview.Name = "GridPreview"
        Me.GridPreview.Size = New System.Drawing.Size(856, 185)
        Me.GridPreview.TabIndex = 0
        Me.GridPreview.TabStop = False
        Me.GridPreview.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewPreview})
        '
        'ViewPreview
        '
        Me.ViewPreview.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewPreview.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewPreview.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewPreview.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ViewPreview.Appearance.Row.Options.UseTextOptions = True
        Me.ViewPreview.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewPreview.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewPreview.ColumnPanelRowHeight = 40
        Me.ViewPreview.GridControl = Me.GridPreview
        Me.ViewPreview.Name = "ViewPreview"
        Me.ViewPreview.OptionsBehavior.Editable = False
        Me.ViewPreview.OptionsCustomization.AllowGroup = False
        Me.ViewPreview.OptionsCustomization.AllowSort = False
        Me.ViewPreview.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ViewPreview.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.ViewPreview.OptionsView.ColumnAutoWidth = False
        Me.ViewPreview.OptionsView.ShowGroupPanel = False
        Me.ViewPreview.OptionsView.ShowIndicator = False
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.ChkRemember)
        Me.PanelControl1.Controls.Add(Me.BtnOk)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 575)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(860, 45)
        Me.PanelControl1.TabIndex = 4
        '
        'ChkRemember
        '
        Me.ChkRemember.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkRemember.EditValue = True
        Me.ChkRemember.Location = New System.Drawing.Point(53, 2)
        Me.ChkRemember.Name = "ChkRemember"
        Me.ChkRemember.Properties.AutoHeight = False
        Me.ChkRemember.Properties.Caption = "حفظ هذا الربط لهذا النوع من الملفات"
        Me.ChkRemember.Size = New System.Drawing.Size(754, 41)
        Me.ChkRemember.TabIndex = 2
        '
        'BtnOk
        '
        Me.BtnOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOk.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnOk.ImageOptions.SvgImage = CType(resources.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOk.Location = New System.Drawing.Point(807, 2)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOk.Size = New System.Drawing.Size(51, 41)
        Me.BtnOk.TabIndex = 0
        Me.BtnOk.ToolTip = "موافق"
        '
        'FrmSmartImportMapping
        '
        resources.ApplyResources(Me, "$this")
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(860, 620)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupPreview)
        Me.Controls.Add(Me.PanelOptions)
        Me.Controls.Add(Me.LblHint)
        Me.Controls.Add(Me.PanelControl1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(720, 520)
        Me.Name = "FrmSmartImportMapping"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ربط أعمدة الملف"
        CType(Me.PanelOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelOptions.ResumeLayout(False)
        CType(Me.ChkFirstRowHeader.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepSample, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepTarget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupPreview.ResumeLayout(False)
        CType(Me.GridPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.ChkRemember.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LblHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelOptions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LblSkipped As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChkFirstRowHeader As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSourceHeader As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSample As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepSample As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents colTarget As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepTarget As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents GroupPreview As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridPreview As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewPreview As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ChkRemember As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BtnOk As DevExpress.XtraEditors.SimpleButton

End Class
