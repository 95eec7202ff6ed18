<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcPatientClinicalForm
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcPatientClinicalForm))
        Me.Commands = New DevExpress.XtraEditors.PanelControl()
        Me.CommandsFlow = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApprove = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.EditorScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.MdtApprovalsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ApprovalsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ApprovalsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colRole = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMemberName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colApprovedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colApprovalState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RoleLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RoleCombo = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.TopGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LblIdentity = New DevExpress.XtraEditors.LabelControl()
        Me.InstancesGrid = New DevExpress.XtraGrid.GridControl()
        Me.InstancesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colInstanceID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInstanceDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInstanceVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInstanceStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FormsTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.DischargePage = New DevExpress.XtraTab.XtraTabPage()
        Me.MdtPage = New DevExpress.XtraTab.XtraTabPage()
        Me.RegistryPage = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.CommandsFlow.SuspendLayout()
        Me.EditorScroll.SuspendLayout()
        CType(Me.MdtApprovalsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MdtApprovalsGroup.SuspendLayout()
        CType(Me.ApprovalsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ApprovalsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopGroup.SuspendLayout()
        CType(Me.InstancesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InstancesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FormsTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoleCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FormsTabs.SuspendLayout()
        Me.SuspendLayout()
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.CommandsFlow)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Location = New System.Drawing.Point(2, 521)
        Me.Commands.Name = "Commands"
        Me.Commands.Size = New System.Drawing.Size(908, 45)
        Me.Commands.TabIndex = 0
        '
        'CommandsFlow
        '
        Me.CommandsFlow.Controls.Add(Me.BtnNew)
        Me.CommandsFlow.Controls.Add(Me.BtnSave)
        Me.CommandsFlow.Controls.Add(Me.BtnSign)
        Me.CommandsFlow.Controls.Add(Me.BtnApprove)
        Me.CommandsFlow.Controls.Add(Me.BtnPrint)
        Me.CommandsFlow.Dock = System.Windows.Forms.DockStyle.Right
        Me.CommandsFlow.Location = New System.Drawing.Point(457, 2)
        Me.CommandsFlow.Name = "CommandsFlow"
        Me.CommandsFlow.Padding = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.CommandsFlow.Size = New System.Drawing.Size(580, 41)
        Me.CommandsFlow.TabIndex = 0
        Me.CommandsFlow.WrapContents = False
        '
        'BtnNew
        '
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnNew.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("NewSvg"), String))))
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(110, 41)
        Me.BtnNew.TabIndex = 0
        Me.BtnNew.Text = "جديد"
        Me.BtnNew.ToolTip = "نموذج جديد"
        '
        'BtnSave
        '
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnSave.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SaveSvg"), String))))
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(110, 41)
        Me.BtnSave.TabIndex = 1
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.ToolTip = "حفظ النموذج"
        '
        'BtnSign
        '
        Me.BtnSign.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnSign.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("SignSvg"), String))))
        Me.BtnSign.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSign.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSign.Name = "BtnSign"
        Me.BtnSign.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSign.Size = New System.Drawing.Size(110, 41)
        Me.BtnSign.TabIndex = 2
        Me.BtnSign.Text = "إقفال النسخة"
        Me.BtnSign.ToolTip = "إقفال هذه النسخة؛ أي تعديل بعدها يُحفظ نسخة جديدة"
        '
        'BtnApprove
        '
        Me.BtnApprove.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnApprove.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("ApproveSvg"), String))))
        Me.BtnApprove.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnApprove.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnApprove.Name = "BtnApprove"
        Me.BtnApprove.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApprove.Size = New System.Drawing.Size(110, 41)
        Me.BtnApprove.TabIndex = 3
        Me.BtnApprove.Text = "قرار اللجنة"
        Me.BtnApprove.ToolTip = "تسجيل قرار عضو اللجنة (MDT)"
        '
        'BtnPrint
        '
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.BtnPrint.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("PrintSvg"), String))))
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(110, 41)
        Me.BtnPrint.TabIndex = 4
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة النموذج"
        '
        'EditorScroll
        '
        Me.EditorScroll.AutoScroll = True
        Me.EditorScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditorScroll.Location = New System.Drawing.Point(2, 152)
        Me.EditorScroll.Name = "EditorScroll"
        Me.EditorScroll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EditorScroll.Size = New System.Drawing.Size(908, 291)
        Me.EditorScroll.TabIndex = 1
        '
        'MdtApprovalsGroup
        '
        Me.MdtApprovalsGroup.Controls.Add(Me.ApprovalsGrid)
        Me.MdtApprovalsGroup.Controls.Add(Me.RoleLabel)
        Me.MdtApprovalsGroup.Controls.Add(Me.RoleCombo)
        Me.MdtApprovalsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MdtApprovalsGroup.Location = New System.Drawing.Point(2, 443)
        Me.MdtApprovalsGroup.Name = "MdtApprovalsGroup"
        Me.MdtApprovalsGroup.Size = New System.Drawing.Size(908, 78)
        Me.MdtApprovalsGroup.TabIndex = 2
        Me.MdtApprovalsGroup.Text = "قرارات أعضاء اللجنة MDT"
        '
        'ApprovalsGrid
        '
        Me.ApprovalsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ApprovalsGrid.Location = New System.Drawing.Point(2, 24)
        Me.ApprovalsGrid.MainView = Me.ApprovalsView
        Me.ApprovalsGrid.Name = "ApprovalsGrid"
        Me.ApprovalsGrid.Size = New System.Drawing.Size(714, 52)
        Me.ApprovalsGrid.TabIndex = 0
        Me.ApprovalsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ApprovalsView})
        '
        'ApprovalsView
        '
        Me.ApprovalsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ApprovalsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ApprovalsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ApprovalsView.Appearance.Row.Options.UseTextOptions = True
        Me.ApprovalsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ApprovalsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ApprovalsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colRole, Me.colMemberName, Me.colApprovedAt, Me.colApprovalState})
        Me.ApprovalsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.ApprovalsView.GridControl = Me.ApprovalsGrid
        Me.ApprovalsView.Name = "ApprovalsView"
        Me.ApprovalsView.OptionsBehavior.Editable = False
        Me.ApprovalsView.OptionsBehavior.ReadOnly = True
        Me.ApprovalsView.OptionsBehavior.AutoPopulateColumns = False
        Me.ApprovalsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ApprovalsView.OptionsView.ShowGroupPanel = False
        '
        'colRole
        '
        Me.colRole.Caption = "الدور"
        Me.colRole.AppearanceCell.Options.UseTextOptions = True
        Me.colRole.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRole.AppearanceHeader.Options.UseTextOptions = True
        Me.colRole.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRole.FieldName = "MemberRole"
        Me.colRole.MinWidth = 130
        Me.colRole.Name = "colRole"
        Me.colRole.Visible = True
        Me.colRole.VisibleIndex = 0
        Me.colRole.Width = 140
        '
        'colMemberName
        '
        Me.colMemberName.Caption = "العضو المعتمِد"
        Me.colMemberName.AppearanceCell.Options.UseTextOptions = True
        Me.colMemberName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMemberName.AppearanceHeader.Options.UseTextOptions = True
        Me.colMemberName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMemberName.FieldName = "MemberName"
        Me.colMemberName.MinWidth = 110
        Me.colMemberName.Name = "colMemberName"
        Me.colMemberName.Visible = True
        Me.colMemberName.VisibleIndex = 1
        Me.colMemberName.Width = 120
        '
        'colApprovedAt
        '
        Me.colApprovedAt.Caption = "تاريخ القرار"
        Me.colApprovedAt.AppearanceCell.Options.UseTextOptions = True
        Me.colApprovedAt.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colApprovedAt.AppearanceHeader.Options.UseTextOptions = True
        Me.colApprovedAt.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colApprovedAt.FieldName = "ApprovedDate"
        Me.colApprovedAt.MinWidth = 100
        Me.colApprovedAt.Name = "colApprovedAt"
        Me.colApprovedAt.Visible = True
        Me.colApprovedAt.VisibleIndex = 2
        Me.colApprovedAt.Width = 105
        '
        'colApprovalState
        '
        Me.colApprovalState.Caption = "الحالة"
        Me.colApprovalState.AppearanceCell.Options.UseTextOptions = True
        Me.colApprovalState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colApprovalState.AppearanceHeader.Options.UseTextOptions = True
        Me.colApprovalState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colApprovalState.FieldName = "ApprovalState"
        Me.colApprovalState.MinWidth = 90
        Me.colApprovalState.Name = "colApprovalState"
        Me.colApprovalState.Visible = True
        Me.colApprovalState.VisibleIndex = 3
        Me.colApprovalState.Width = 95
        '
        'RoleLabel
        '
        Me.RoleLabel.Appearance.Options.UseTextOptions = True
        Me.RoleLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoleLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RoleLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.RoleLabel.Location = New System.Drawing.Point(716, 24)
        Me.RoleLabel.Name = "RoleLabel"
        Me.RoleLabel.Size = New System.Drawing.Size(40, 52)
        Me.RoleLabel.TabIndex = 1
        Me.RoleLabel.Text = "الدور :"
        '
        'RoleCombo
        '
        Me.RoleCombo.Dock = System.Windows.Forms.DockStyle.Right
        Me.RoleCombo.Location = New System.Drawing.Point(756, 24)
        Me.RoleCombo.Name = "RoleCombo"
        Me.RoleCombo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RoleCombo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.RoleCombo.Size = New System.Drawing.Size(150, 22)
        Me.RoleCombo.TabIndex = 2
        '
        'TopGroup
        '
        Me.TopGroup.Controls.Add(Me.InstancesGrid)
        Me.TopGroup.Controls.Add(Me.LblIdentity)
        Me.TopGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopGroup.Location = New System.Drawing.Point(2, 2)
        Me.TopGroup.Name = "TopGroup"
        Me.TopGroup.Size = New System.Drawing.Size(908, 150)
        Me.TopGroup.TabIndex = 3
        Me.TopGroup.Text = "النماذج الطبية للحالة"
        '
        'LblIdentity
        '
        Me.LblIdentity.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold)
        Me.LblIdentity.Appearance.Options.UseTextOptions = True
        Me.LblIdentity.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblIdentity.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblIdentity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblIdentity.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblIdentity.Location = New System.Drawing.Point(2, 24)
        Me.LblIdentity.Name = "LblIdentity"
        Me.LblIdentity.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.LblIdentity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblIdentity.Size = New System.Drawing.Size(904, 28)
        Me.LblIdentity.TabIndex = 0
        Me.LblIdentity.Text = "لم يتم تحميل الحالة"
        '
        'InstancesGrid
        '
        Me.InstancesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InstancesGrid.Location = New System.Drawing.Point(2, 24)
        Me.InstancesGrid.MainView = Me.InstancesView
        Me.InstancesGrid.Name = "InstancesGrid"
        Me.InstancesGrid.Size = New System.Drawing.Size(904, 124)
        Me.InstancesGrid.TabIndex = 1
        Me.InstancesGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.InstancesView})
        '
        'InstancesView
        '
        Me.InstancesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.InstancesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InstancesView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InstancesView.Appearance.Row.Options.UseTextOptions = True
        Me.InstancesView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.InstancesView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.InstancesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colInstanceID, Me.colInstanceDate, Me.colInstanceVersion, Me.colInstanceStatus})
        Me.InstancesView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.InstancesView.GridControl = Me.InstancesGrid
        Me.InstancesView.Name = "InstancesView"
        Me.InstancesView.OptionsBehavior.Editable = False
        Me.InstancesView.OptionsBehavior.ReadOnly = True
        Me.InstancesView.OptionsBehavior.AutoPopulateColumns = False
        Me.InstancesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.InstancesView.OptionsView.ShowGroupPanel = False
        '
        'colInstanceID
        '
        Me.colInstanceID.Caption = "المعرف"
        Me.colInstanceID.AppearanceCell.Options.UseTextOptions = True
        Me.colInstanceID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceID.AppearanceHeader.Options.UseTextOptions = True
        Me.colInstanceID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceID.FieldName = "IDNumber"
        Me.colInstanceID.MinWidth = 70
        Me.colInstanceID.Name = "colInstanceID"
        Me.colInstanceID.Visible = True
        Me.colInstanceID.VisibleIndex = 0
        Me.colInstanceID.Width = 75
        '
        'colInstanceDate
        '
        Me.colInstanceDate.Caption = "تاريخ الإنشاء"
        Me.colInstanceDate.AppearanceCell.Options.UseTextOptions = True
        Me.colInstanceDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colInstanceDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceDate.FieldName = "SaveDate"
        Me.colInstanceDate.MinWidth = 110
        Me.colInstanceDate.Name = "colInstanceDate"
        Me.colInstanceDate.Visible = True
        Me.colInstanceDate.VisibleIndex = 1
        Me.colInstanceDate.Width = 115
        '
        'colInstanceVersion
        '
        Me.colInstanceVersion.Caption = "الإصدار"
        Me.colInstanceVersion.AppearanceCell.Options.UseTextOptions = True
        Me.colInstanceVersion.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceVersion.AppearanceHeader.Options.UseTextOptions = True
        Me.colInstanceVersion.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceVersion.FieldName = "VersionNo"
        Me.colInstanceVersion.MinWidth = 70
        Me.colInstanceVersion.Name = "colInstanceVersion"
        Me.colInstanceVersion.Visible = True
        Me.colInstanceVersion.VisibleIndex = 2
        Me.colInstanceVersion.Width = 75
        '
        'colInstanceStatus
        '
        Me.colInstanceStatus.Caption = "الحالة"
        Me.colInstanceStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colInstanceStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colInstanceStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInstanceStatus.FieldName = "FormStatus"
        Me.colInstanceStatus.MinWidth = 100
        Me.colInstanceStatus.Name = "colInstanceStatus"
        Me.colInstanceStatus.Visible = True
        Me.colInstanceStatus.VisibleIndex = 3
        Me.colInstanceStatus.Width = 110
        '
        'FormsTabs
        '
        Me.FormsTabs.Dock = System.Windows.Forms.DockStyle.Top
        Me.FormsTabs.Location = New System.Drawing.Point(2, 2)
        Me.FormsTabs.Name = "FormsTabs"
        Me.FormsTabs.SelectedTabPage = Me.DischargePage
        Me.FormsTabs.Size = New System.Drawing.Size(908, 26)
        Me.FormsTabs.TabIndex = 4
        Me.FormsTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DischargePage, Me.MdtPage, Me.RegistryPage})
        '
        'DischargePage
        '
        Me.DischargePage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("DischargeSvg"), String))))
        Me.DischargePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.DischargePage.Name = "DischargePage"
        Me.DischargePage.Text = "ورقة الخروج"
        '
        'MdtPage
        '
        Me.MdtPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("MdtSvg"), String))))
        Me.MdtPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.MdtPage.Name = "MdtPage"
        Me.MdtPage.Text = "لجنة الأورام MDT"
        '
        'RegistryPage
        '
        Me.RegistryPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(resources.GetObject("RegistrySvg"), String))))
        Me.RegistryPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.RegistryPage.Name = "RegistryPage"
        Me.RegistryPage.Text = "سجل الأورام"
        '
        'UcPatientClinicalForm
        '
        Me.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.EditorScroll)
        Me.Controls.Add(Me.MdtApprovalsGroup)
        Me.Controls.Add(Me.TopGroup)
        Me.Controls.Add(Me.FormsTabs)
        Me.Controls.Add(Me.Commands)
        Me.Name = "UcPatientClinicalForm"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(912, 568)
        CType(Me.Commands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.CommandsFlow.ResumeLayout(False)
        Me.EditorScroll.ResumeLayout(False)
        CType(Me.MdtApprovalsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MdtApprovalsGroup.ResumeLayout(False)
        CType(Me.ApprovalsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ApprovalsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopGroup.ResumeLayout(False)
        CType(Me.InstancesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InstancesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FormsTabs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoleCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FormsTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Commands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CommandsFlow As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditorScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents MdtApprovalsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ApprovalsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ApprovalsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colRole As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMemberName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colApprovedAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colApprovalState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RoleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RoleCombo As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents TopGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblIdentity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InstancesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents InstancesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colInstanceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInstanceDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInstanceVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInstanceStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FormsTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DischargePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MdtPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RegistryPage As DevExpress.XtraTab.XtraTabPage

End Class
