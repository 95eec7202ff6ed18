<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPatientClinicalActivity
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPatientClinicalActivity))
        Me.ActivityGrid = New DevExpress.XtraGrid.GridControl()
        Me.ActivityView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSection = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colActionKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colActingUser = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colActingDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEventText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDetail = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Footer = New DevExpress.XtraEditors.PanelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOlder = New DevExpress.XtraEditors.SimpleButton()
        Me.DetailPanel = New DevExpress.XtraEditors.PanelControl()
        Me.DetailText = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ActivityGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActivityView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetailPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Footer.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'ActivityGrid
        '
        Me.ActivityGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ActivityGrid.Location = New System.Drawing.Point(2, 2)
        Me.ActivityGrid.MainView = Me.ActivityView
        Me.ActivityGrid.Name = "ActivityGrid"
        Me.ActivityGrid.Size = New System.Drawing.Size(896, 491)
        Me.ActivityGrid.TabIndex = 0
        Me.ActivityGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ActivityView})
        '
        'ActivityView
        '
        Me.ActivityView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ActivityView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ActivityView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ActivityView.Appearance.Row.Options.UseTextOptions = True
        Me.ActivityView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ActivityView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ActivityView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.ActivityView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ActivityView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ActivityView.Appearance.GroupRow.Options.UseTextOptions = True
        Me.ActivityView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ActivityView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ActivityView.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.ActivityView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ActivityView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ActivityView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDate, Me.colSection, Me.colActionKind, Me.colActingUser, Me.colActingDoctor, Me.colEventText, Me.colDetail})
        Me.ActivityView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.ActivityView.GridControl = Me.ActivityGrid
        Me.ActivityView.Name = "ActivityView"
        Me.ActivityView.OptionsBehavior.Editable = False
        Me.ActivityView.OptionsBehavior.ReadOnly = True
        Me.ActivityView.OptionsBehavior.AutoPopulateColumns = False
        Me.ActivityView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ActivityView.OptionsView.ShowGroupPanel = False
        Me.ActivityView.OptionsView.ColumnAutoWidth = False
        '
        'colDate
        '
        Me.colDate.Caption = "التاريخ والوقت"
        Me.colDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDate.FieldName = "Date"
        Me.colDate.MinWidth = 145
        Me.colDate.Name = "colDate"
        Me.colDate.Visible = True
        Me.colDate.VisibleIndex = 0
        Me.colDate.Width = 160
        '
        'colSection
        '
        Me.colSection.Caption = "القسم"
        Me.colSection.AppearanceCell.Options.UseTextOptions = True
        Me.colSection.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSection.AppearanceHeader.Options.UseTextOptions = True
        Me.colSection.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSection.FieldName = "Section"
        Me.colSection.MinWidth = 110
        Me.colSection.Name = "colSection"
        Me.colSection.Visible = True
        Me.colSection.VisibleIndex = 1
        Me.colSection.Width = 120
        '
        'colActionKind
        '
        Me.colActionKind.Caption = "الإجراء"
        Me.colActionKind.AppearanceCell.Options.UseTextOptions = True
        Me.colActionKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActionKind.AppearanceHeader.Options.UseTextOptions = True
        Me.colActionKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActionKind.FieldName = "ActionKind"
        Me.colActionKind.MinWidth = 90
        Me.colActionKind.Name = "colActionKind"
        Me.colActionKind.Visible = True
        Me.colActionKind.VisibleIndex = 2
        Me.colActionKind.Width = 95
        '
        'colActingUser
        '
        Me.colActingUser.Caption = "المستخدم المنفذ"
        Me.colActingUser.AppearanceCell.Options.UseTextOptions = True
        Me.colActingUser.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActingUser.AppearanceHeader.Options.UseTextOptions = True
        Me.colActingUser.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActingUser.FieldName = "ActingUser"
        Me.colActingUser.MinWidth = 110
        Me.colActingUser.Name = "colActingUser"
        Me.colActingUser.Visible = True
        Me.colActingUser.VisibleIndex = 3
        Me.colActingUser.Width = 120
        '
        'colActingDoctor
        '
        Me.colActingDoctor.Caption = "الطبيب المنفذ"
        Me.colActingDoctor.AppearanceCell.Options.UseTextOptions = True
        Me.colActingDoctor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActingDoctor.AppearanceHeader.Options.UseTextOptions = True
        Me.colActingDoctor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colActingDoctor.FieldName = "ActingDoctor"
        Me.colActingDoctor.MinWidth = 120
        Me.colActingDoctor.Name = "colActingDoctor"
        Me.colActingDoctor.Visible = True
        Me.colActingDoctor.VisibleIndex = 4
        Me.colActingDoctor.Width = 130
        '
        'colEventText
        '
        Me.colEventText.Caption = "البيان"
        Me.colEventText.AppearanceCell.Options.UseTextOptions = True
        Me.colEventText.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventText.AppearanceHeader.Options.UseTextOptions = True
        Me.colEventText.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventText.FieldName = "EventText"
        Me.colEventText.MinWidth = 150
        Me.colEventText.Name = "colEventText"
        Me.colEventText.Visible = True
        Me.colEventText.VisibleIndex = 5
        Me.colEventText.Width = 180
        '
        'colDetail
        '
        Me.colDetail.Caption = "تفاصيل التغييرات"
        Me.colDetail.AppearanceCell.Options.UseTextOptions = True
        Me.colDetail.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail.AppearanceHeader.Options.UseTextOptions = True
        Me.colDetail.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDetail.FieldName = "DetailText"
        Me.colDetail.MinWidth = 220
        Me.colDetail.Name = "colDetail"
        Me.colDetail.Visible = True
        Me.colDetail.VisibleIndex = 6
        Me.colDetail.Width = 300
        '
        'DetailPanel
        '
        Me.DetailPanel.Controls.Add(Me.DetailText)
        Me.DetailPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DetailPanel.Location = New System.Drawing.Point(2, 413)
        Me.DetailPanel.Name = "DetailPanel"
        Me.DetailPanel.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.DetailPanel.Size = New System.Drawing.Size(896, 80)
        Me.DetailPanel.TabIndex = 2
        Me.DetailPanel.Text = "تفاصيل الحدث المحدد"
        '
        'DetailText
        '
        Me.DetailText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DetailText.Appearance.Options.UseTextOptions = True
        Me.DetailText.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.DetailText.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.DetailText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailText.Location = New System.Drawing.Point(6, 4)
        Me.DetailText.Name = "DetailText"
        Me.DetailText.Size = New System.Drawing.Size(884, 72)
        Me.DetailText.TabIndex = 0
        Me.DetailText.Text = ""
        '
        'Footer
        '
        Me.Footer.Controls.Add(Me.StatusLabel)
        Me.Footer.Controls.Add(Me.Commands)
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Location = New System.Drawing.Point(2, 493)
        Me.Footer.Name = "Footer"
        Me.Footer.Size = New System.Drawing.Size(896, 45)
        Me.Footer.TabIndex = 1
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.BtnRefresh)
        Me.Commands.Controls.Add(Me.BtnOlder)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Right
        Me.Commands.Location = New System.Drawing.Point(736, 2)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.Commands.Size = New System.Drawing.Size(158, 41)
        Me.Commands.TabIndex = 0
        Me.Commands.WrapContents = False
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Location = New System.Drawing.Point(2, 2)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.StatusLabel.Size = New System.Drawing.Size(734, 41)
        Me.StatusLabel.TabIndex = 1
        Me.StatusLabel.Text = "لم يتم التحميل"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("RefreshSvg")))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnRefresh.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 0
        Me.BtnRefresh.Text = ""
        Me.BtnRefresh.ToolTip = "تحديث النشاط"
        '
        'BtnOlder
        '
        Me.BtnOlder.Enabled = False
        Me.BtnOlder.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.BtnOlder.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("OlderSvg")))))
        Me.BtnOlder.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnOlder.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
        Me.BtnOlder.Name = "BtnOlder"
        Me.BtnOlder.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOlder.Size = New System.Drawing.Size(51, 41)
        Me.BtnOlder.TabIndex = 1
        Me.BtnOlder.Text = ""
        Me.BtnOlder.ToolTip = "السجلات الأقدم"
        '
        'FrmPatientClinicalActivity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 540)
        Me.Controls.Add(Me.ActivityGrid)
        Me.Controls.Add(Me.DetailPanel)
        Me.Controls.Add(Me.Footer)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPatientClinicalActivity"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "النشاط الطبي للحالة"
        Me.Text = "النشاط الطبي للحالة"
        CType(Me.ActivityGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActivityView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetailPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Footer.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ActivityGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ActivityView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSection As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colActionKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colActingUser As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colActingDoctor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEventText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDetail As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Footer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOlder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DetailPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DetailText As DevExpress.XtraEditors.LabelControl

End Class
