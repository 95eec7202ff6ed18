<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmBranchOutbox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchOutbox))
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 716)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl
        Me.HeadlineLabel = New DevExpress.XtraEditors.LabelControl
        Me.StatusLine = New DevExpress.XtraEditors.LabelControl
        Me.SyncRow = New System.Windows.Forms.TableLayoutPanel
        Me.SyncButton = New DevExpress.XtraEditors.SimpleButton
        Me.ModePanel = New System.Windows.Forms.Panel
        Me.AlwaysLocalToggle = New DevExpress.XtraEditors.ToggleSwitch
        Me.ModeNote = New DevExpress.XtraEditors.LabelControl
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel
        Me.SendButton = New DevExpress.XtraEditors.SimpleButton
        Me.RefreshNowButton = New DevExpress.XtraEditors.SimpleButton
        Me.FileButton = New DevExpress.XtraEditors.SimpleButton
        Me.LinkButton = New DevExpress.XtraEditors.SimpleButton
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton
        Me.CloseButton = New DevExpress.XtraEditors.SimpleButton
        Me.Body = New System.Windows.Forms.Panel
        Me.CountsGroup = New DevExpress.XtraEditors.GroupControl
        Me.CountsGrid = New DevExpress.XtraGrid.GridControl
        Me.CountsView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ColState = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColNote = New DevExpress.XtraGrid.Columns.GridColumn
        Me.HeldGroup = New DevExpress.XtraEditors.GroupControl
        Me.HeldCommands = New System.Windows.Forms.FlowLayoutPanel
        Me.OpenDocumentButton = New DevExpress.XtraEditors.SimpleButton
        Me.RetryButton = New DevExpress.XtraEditors.SimpleButton
        Me.AcceptCompanyButton = New DevExpress.XtraEditors.SimpleButton
        Me.HeldGrid = New DevExpress.XtraGrid.GridControl
        Me.HeldView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.ColHeldKind = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColHeldNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColHeldDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColHeldReason = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColHeldAction = New DevExpress.XtraGrid.Columns.GridColumn
        Me.SyncRow.SuspendLayout()
        Me.ModePanel.SuspendLayout()
        CType(Me.AlwaysLocalToggle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.Body.SuspendLayout()
        CType(Me.CountsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CountsGroup.SuspendLayout()
        CType(Me.CountsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CountsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeldGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeldGroup.SuspendLayout()
        Me.HeldCommands.SuspendLayout()
        CType(Me.HeldGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeldView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Size = New System.Drawing.Size(784, 34)
        Me.HeaderLabel.Text = "صندوق الفرع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.DescriptionLabel.Appearance.Options.UseFont = True
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Location = New System.Drawing.Point(0, 34)
        Me.DescriptionLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.Size = New System.Drawing.Size(784, 26)
        Me.DescriptionLabel.Text = "ما وصل من عمل الفرع إلى الشركة، وما الذي ما زال هنا ولماذا."
        '
        'HeadlineLabel
        '
        Me.HeadlineLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Bold)
        Me.HeadlineLabel.Appearance.Options.UseFont = True
        Me.HeadlineLabel.Appearance.Options.UseTextOptions = True
        Me.HeadlineLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.HeadlineLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeadlineLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.HeadlineLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeadlineLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeadlineLabel.Location = New System.Drawing.Point(0, 60)
        Me.HeadlineLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.HeadlineLabel.Name = "HeadlineLabel"
        Me.HeadlineLabel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.HeadlineLabel.Size = New System.Drawing.Size(784, 52)
        Me.HeadlineLabel.Text = " "
        '
        'StatusLine
        '
        Me.StatusLine.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StatusLine.Appearance.Options.UseFont = True
        Me.StatusLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLine.Location = New System.Drawing.Point(0, 431)
        Me.StatusLine.Margin = New System.Windows.Forms.Padding(3)
        Me.StatusLine.Name = "StatusLine"
        Me.StatusLine.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        Me.StatusLine.Size = New System.Drawing.Size(784, 32)
        Me.StatusLine.Text = " "
        '
        'SyncRow
        '
        Me.SyncRow.ColumnCount = 2
        Me.SyncRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 122.0!))
        Me.SyncRow.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SyncRow.Controls.Add(Me.SyncButton, 0, 0)
        Me.SyncRow.Controls.Add(Me.ModePanel, 1, 0)
        Me.SyncRow.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SyncRow.Location = New System.Drawing.Point(0, 306)
        Me.SyncRow.Margin = New System.Windows.Forms.Padding(0)
        Me.SyncRow.Name = "SyncRow"
        Me.SyncRow.Padding = New System.Windows.Forms.Padding(4)
        Me.SyncRow.RowCount = 1
        Me.SyncRow.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SyncRow.Size = New System.Drawing.Size(784, 84)
        Me.SyncRow.TabIndex = 6
        '
        'SyncButton
        '
        Me.SyncButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.SyncButton.Appearance.Options.UseFont = True
        Me.SyncButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.SyncButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SyncButton.ImageOptions.SvgImage = CType(resources.GetObject("SyncButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SyncButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.SyncButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SyncButton.Name = "SyncButton"
        Me.SyncButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SyncButton.Size = New System.Drawing.Size(114, 41)
        Me.SyncButton.TabIndex = 0
        Me.SyncButton.Text = "مزامنة"
        Me.SyncButton.ToolTip = "يرسل عمل هذا الفرع إلى الشركة ثم يستلم منها آخر البيانات"
        '
        'ModePanel
        '
        Me.ModePanel.Controls.Add(Me.ModeNote)
        Me.ModePanel.Controls.Add(Me.AlwaysLocalToggle)
        Me.ModePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ModePanel.Name = "ModePanel"
        Me.ModePanel.TabIndex = 1
        '
        'AlwaysLocalToggle
        '
        Me.AlwaysLocalToggle.Dock = System.Windows.Forms.DockStyle.Top
        Me.AlwaysLocalToggle.Location = New System.Drawing.Point(0, 0)
        Me.AlwaysLocalToggle.Name = "AlwaysLocalToggle"
        Me.AlwaysLocalToggle.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.AlwaysLocalToggle.Properties.Appearance.Options.UseFont = True
        Me.AlwaysLocalToggle.Properties.AutoWidth = True
        Me.AlwaysLocalToggle.Properties.OffText = "العمل على نسخة الفرع دائمًا، والمزامنة عند الطلب"
        Me.AlwaysLocalToggle.Properties.OnText = "العمل على نسخة الفرع دائمًا، والمزامنة عند الطلب"
        Me.AlwaysLocalToggle.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AlwaysLocalToggle.Size = New System.Drawing.Size(500, 28)
        Me.AlwaysLocalToggle.TabIndex = 0
        Me.AlwaysLocalToggle.ToolTip = "يفتح البرنامج على هذا الجهاز نسخة الفرع مباشرة طوال اليوم، وتبقى المزامنة بيدك"
        '
        'ModeNote
        '
        Me.ModeNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ModeNote.Appearance.Options.UseFont = True
        Me.ModeNote.Appearance.Options.UseTextOptions = True
        Me.ModeNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.ModeNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.ModeNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ModeNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModeNote.Name = "ModeNote"
        Me.ModeNote.TabIndex = 1
        Me.ModeNote.Text = "يفتح البرنامج على هذا الجهاز نسخة الفرع طوال اليوم دون اتصال بالشركة. اضغط «مزامن" & _
            "ة» في نهاية اليوم أو في أي لحظة لإرسال عملك واستلام بيانات الشركة."
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.SendButton)
        Me.Commands.Controls.Add(Me.RefreshNowButton)
        Me.Commands.Controls.Add(Me.FileButton)
        Me.Commands.Controls.Add(Me.LinkButton)
        Me.Commands.Controls.Add(Me.RefreshButton)
        Me.Commands.Controls.Add(Me.CloseButton)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.Location = New System.Drawing.Point(0, 382)
        Me.Commands.Margin = New System.Windows.Forms.Padding(0)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.Size = New System.Drawing.Size(784, 49)
        Me.Commands.TabIndex = 4
        Me.Commands.WrapContents = False
        '
        'SendButton
        '
        Me.SendButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.SendButton.Appearance.Options.UseFont = True
        Me.SendButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SendButton.ImageOptions.SvgImage = CType(resources.GetObject("SendButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SendButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.SendButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SendButton.Name = "SendButton"
        Me.SendButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SendButton.Size = New System.Drawing.Size(110, 41)
        Me.SendButton.TabIndex = 0
        Me.SendButton.Text = "إرسال الآن"
        Me.SendButton.ToolTip = "يرسل عمل الفرع إلى الشركة عبر الربط المحفوظ"
        '
        'RefreshNowButton
        '
        Me.RefreshNowButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RefreshNowButton.Appearance.Options.UseFont = True
        Me.RefreshNowButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.RefreshNowButton.ImageOptions.SvgImage = CType(resources.GetObject("RefreshNowButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RefreshNowButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RefreshNowButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RefreshNowButton.Name = "RefreshNowButton"
        Me.RefreshNowButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshNowButton.Size = New System.Drawing.Size(110, 41)
        Me.RefreshNowButton.TabIndex = 5
        Me.RefreshNowButton.Text = "حدّث الآن"
        Me.RefreshNowButton.ToolTip = "يطلب نسخة حديثة من الشركة ويحدّث النسخة المحلية الآن"
        '
        'FileButton
        '
        Me.FileButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.FileButton.Appearance.Options.UseFont = True
        Me.FileButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.FileButton.ImageOptions.SvgImage = CType(resources.GetObject("FileButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.FileButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.FileButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.FileButton.Name = "FileButton"
        Me.FileButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.FileButton.Size = New System.Drawing.Size(110, 41)
        Me.FileButton.TabIndex = 1
        Me.FileButton.Text = "مزامنة بملف"
        Me.FileButton.ToolTip = "يكتب ملفًا واحدًا يحمل عمل الفرع إلى أي جهاز متصل بالشركة"
        '
        'LinkButton
        '
        Me.LinkButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.LinkButton.Appearance.Options.UseFont = True
        Me.LinkButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.LinkButton.ImageOptions.SvgImage = CType(resources.GetObject("LinkButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LinkButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.LinkButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LinkButton.Name = "LinkButton"
        Me.LinkButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.LinkButton.Size = New System.Drawing.Size(110, 41)
        Me.LinkButton.TabIndex = 2
        Me.LinkButton.Text = "ربط الشركة"
        Me.LinkButton.ToolTip = "حفظ عنوان شركة هذا الفرع ومستخدم الدخول لديها (مرة واحدة)"
        '
        'RefreshButton
        '
        Me.RefreshButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RefreshButton.Appearance.Options.UseFont = True
        Me.RefreshButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.RefreshButton.ImageOptions.SvgImage = CType(resources.GetObject("RefreshButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RefreshButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RefreshButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshButton.Size = New System.Drawing.Size(110, 41)
        Me.RefreshButton.TabIndex = 3
        Me.RefreshButton.Text = "تحديث"
        Me.RefreshButton.ToolTip = "إعادة قراءة حالة الصندوق (F5)"
        '
        'CloseButton
        '
        Me.CloseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseButton.Appearance.Options.UseFont = True
        Me.CloseButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CloseButton.ImageOptions.SvgImage = CType(resources.GetObject("CloseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CloseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseButton.Size = New System.Drawing.Size(110, 41)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "إغلاق"
        Me.CloseButton.ToolTip = "إغلاق الشاشة (العمل يستمر وحده)"
        '
        'Body
        '
        Me.Body.Controls.Add(Me.HeldGroup)
        Me.Body.Controls.Add(Me.CountsGroup)
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Location = New System.Drawing.Point(0, 60)
        Me.Body.Margin = New System.Windows.Forms.Padding(0)
        Me.Body.Name = "Body"
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Size = New System.Drawing.Size(784, 439)
        Me.Body.TabIndex = 3
        '
        'CountsGroup
        '
        Me.CountsGroup.Controls.Add(Me.CountsGrid)
        Me.CountsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.CountsGroup.Location = New System.Drawing.Point(6, 2)
        Me.CountsGroup.Name = "CountsGroup"
        Me.CountsGroup.Size = New System.Drawing.Size(772, 214)
        Me.CountsGroup.TabIndex = 1
        Me.CountsGroup.Text = "حالة الصندوق"
        '
        'CountsGrid
        '
        Me.CountsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CountsGrid.Location = New System.Drawing.Point(2, 24)
        Me.CountsGrid.MainView = Me.CountsView
        Me.CountsGrid.Name = "CountsGrid"
        Me.CountsGrid.Size = New System.Drawing.Size(768, 188)
        Me.CountsGrid.TabIndex = 0
        Me.CountsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.CountsView})
        '
        'CountsView
        '
        Me.CountsView.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.CountsView.Appearance.HeaderPanel.Options.UseFont = True
        Me.CountsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.CountsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CountsView.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CountsView.Appearance.Row.Options.UseFont = True
        Me.CountsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColState, Me.ColCount, Me.ColNote})
        Me.CountsView.GridControl = Me.CountsGrid
        Me.CountsView.Name = "CountsView"
        Me.CountsView.OptionsBehavior.Editable = False
        Me.CountsView.OptionsCustomization.AllowGroup = False
        Me.CountsView.OptionsMenu.EnableColumnMenu = False
        Me.CountsView.OptionsView.EnableAppearanceEvenRow = False
        Me.CountsView.OptionsView.EnableAppearanceOddRow = False
        Me.CountsView.OptionsView.ShowGroupPanel = False
        Me.CountsView.OptionsView.ShowIndicator = False
        '
        'ColState
        '
        Me.ColState.AppearanceCell.Options.UseTextOptions = True
        Me.ColState.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColState.AppearanceHeader.Options.UseTextOptions = True
        Me.ColState.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColState.Caption = "الحالة"
        Me.ColState.FieldName = "State"
        Me.ColState.MinWidth = 160
        Me.ColState.Name = "ColState"
        Me.ColState.Visible = True
        Me.ColState.VisibleIndex = 0
        Me.ColState.Width = 170
        '
        'ColCount
        '
        Me.ColCount.AppearanceCell.Options.UseTextOptions = True
        Me.ColCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCount.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCount.Caption = "العدد"
        Me.ColCount.FieldName = "Count"
        Me.ColCount.MinWidth = 70
        Me.ColCount.Name = "ColCount"
        Me.ColCount.Visible = True
        Me.ColCount.VisibleIndex = 1
        Me.ColCount.Width = 70
        '
        'ColNote
        '
        Me.ColNote.AppearanceCell.Options.UseTextOptions = True
        Me.ColNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.AppearanceHeader.Options.UseTextOptions = True
        Me.ColNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColNote.Caption = "التفاصيل"
        Me.ColNote.FieldName = "Note"
        Me.ColNote.MinWidth = 240
        Me.ColNote.Name = "ColNote"
        Me.ColNote.Visible = True
        Me.ColNote.VisibleIndex = 2
        Me.ColNote.Width = 420
        '
        'HeldGroup
        '
        Me.HeldGroup.Controls.Add(Me.HeldGrid)
        Me.HeldGroup.Controls.Add(Me.HeldCommands)
        Me.HeldGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeldGroup.Location = New System.Drawing.Point(6, 220)
        Me.HeldGroup.Name = "HeldGroup"
        Me.HeldGroup.Size = New System.Drawing.Size(772, 221)
        Me.HeldGroup.TabIndex = 0
        Me.HeldGroup.Text = "ما بقي في الفرع"
        '
        'HeldCommands
        '
        Me.HeldCommands.Controls.Add(Me.OpenDocumentButton)
        Me.HeldCommands.Controls.Add(Me.RetryButton)
        Me.HeldCommands.Controls.Add(Me.AcceptCompanyButton)
        Me.HeldCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeldCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.HeldCommands.Location = New System.Drawing.Point(2, 24)
        Me.HeldCommands.Margin = New System.Windows.Forms.Padding(0)
        Me.HeldCommands.Name = "HeldCommands"
        Me.HeldCommands.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.HeldCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeldCommands.Size = New System.Drawing.Size(768, 49)
        Me.HeldCommands.TabIndex = 1
        Me.HeldCommands.WrapContents = False
        '
        'OpenDocumentButton
        '
        Me.OpenDocumentButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.OpenDocumentButton.Appearance.Options.UseFont = True
        Me.OpenDocumentButton.Enabled = False
        Me.OpenDocumentButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.OpenDocumentButton.ImageOptions.SvgImage = CType(resources.GetObject("OpenDocumentButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.OpenDocumentButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.OpenDocumentButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.OpenDocumentButton.Name = "OpenDocumentButton"
        Me.OpenDocumentButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.OpenDocumentButton.Size = New System.Drawing.Size(150, 41)
        Me.OpenDocumentButton.TabIndex = 0
        Me.OpenDocumentButton.Text = "افتح المستند"
        Me.OpenDocumentButton.ToolTip = "يفتح شاشة هذا المستند الأصلية على المستند نفسه"
        '
        'RetryButton
        '
        Me.RetryButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.RetryButton.Appearance.Options.UseFont = True
        Me.RetryButton.Enabled = False
        Me.RetryButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.RetryButton.ImageOptions.SvgImage = CType(resources.GetObject("RetryButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.RetryButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.RetryButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RetryButton.Name = "RetryButton"
        Me.RetryButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RetryButton.Size = New System.Drawing.Size(150, 41)
        Me.RetryButton.TabIndex = 1
        Me.RetryButton.Text = "أعد المحاولة"
        Me.RetryButton.ToolTip = "يعيد فحص هذا المستند الآن؛ فإن صار يمكن إرساله أرسله الصندوق من تلقاء نفسه"
        '
        'AcceptCompanyButton
        '
        Me.AcceptCompanyButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.AcceptCompanyButton.Appearance.Options.UseFont = True
        Me.AcceptCompanyButton.Enabled = False
        Me.AcceptCompanyButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.AcceptCompanyButton.ImageOptions.SvgImage = CType(resources.GetObject("AcceptCompanyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.AcceptCompanyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.AcceptCompanyButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.AcceptCompanyButton.Name = "AcceptCompanyButton"
        Me.AcceptCompanyButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.AcceptCompanyButton.Size = New System.Drawing.Size(150, 41)
        Me.AcceptCompanyButton.TabIndex = 2
        Me.AcceptCompanyButton.Text = "اعتمد نسخة الشركة"
        Me.AcceptCompanyButton.ToolTip = "يُبقي ما عند الشركة ويغلق هذا المستند عند الفرع (لمدير النظام؛ لا يصل ما تغير هن" & _
            "ا إلى الشركة)"
        '
        'HeldGrid
        '
        Me.HeldGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeldGrid.Location = New System.Drawing.Point(2, 73)
        Me.HeldGrid.MainView = Me.HeldView
        Me.HeldGrid.Name = "HeldGrid"
        Me.HeldGrid.Size = New System.Drawing.Size(768, 146)
        Me.HeldGrid.TabIndex = 0
        Me.HeldGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.HeldView})
        '
        'HeldView
        '
        Me.HeldView.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.HeldView.Appearance.HeaderPanel.Options.UseFont = True
        Me.HeldView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.HeldView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.HeldView.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.HeldView.Appearance.Row.Options.UseFont = True
        Me.HeldView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColHeldKind, Me.ColHeldNumber, Me.ColHeldDate, Me.ColHeldReason, Me.ColHeldAction})
        Me.HeldView.GridControl = Me.HeldGrid
        Me.HeldView.Name = "HeldView"
        Me.HeldView.OptionsBehavior.Editable = False
        Me.HeldView.OptionsCustomization.AllowGroup = False
        Me.HeldView.OptionsMenu.EnableColumnMenu = False
        Me.HeldView.OptionsView.EnableAppearanceEvenRow = False
        Me.HeldView.OptionsView.EnableAppearanceOddRow = False
        Me.HeldView.OptionsView.ShowGroupPanel = False
        Me.HeldView.OptionsView.ShowIndicator = False
        '
        'ColHeldKind
        '
        Me.ColHeldKind.AppearanceCell.Options.UseTextOptions = True
        Me.ColHeldKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldKind.AppearanceHeader.Options.UseTextOptions = True
        Me.ColHeldKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldKind.Caption = "المستند"
        Me.ColHeldKind.FieldName = "Kind"
        Me.ColHeldKind.MinWidth = 170
        Me.ColHeldKind.Name = "ColHeldKind"
        Me.ColHeldKind.Visible = True
        Me.ColHeldKind.VisibleIndex = 0
        Me.ColHeldKind.Width = 190
        '
        'ColHeldNumber
        '
        Me.ColHeldNumber.AppearanceCell.Options.UseTextOptions = True
        Me.ColHeldNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.ColHeldNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldNumber.Caption = "الرقم"
        Me.ColHeldNumber.FieldName = "Number"
        Me.ColHeldNumber.MinWidth = 80
        Me.ColHeldNumber.Name = "ColHeldNumber"
        Me.ColHeldNumber.Visible = True
        Me.ColHeldNumber.VisibleIndex = 1
        Me.ColHeldNumber.Width = 90
        '
        'ColHeldDate
        '
        Me.ColHeldDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColHeldDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColHeldDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldDate.Caption = "التاريخ"
        Me.ColHeldDate.FieldName = "Date"
        Me.ColHeldDate.MinWidth = 80
        Me.ColHeldDate.Name = "ColHeldDate"
        Me.ColHeldDate.Visible = True
        Me.ColHeldDate.VisibleIndex = 2
        Me.ColHeldDate.Width = 90
        '
        'ColHeldReason
        '
        Me.ColHeldReason.AppearanceCell.Options.UseTextOptions = True
        Me.ColHeldReason.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldReason.AppearanceHeader.Options.UseTextOptions = True
        Me.ColHeldReason.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldReason.Caption = "السبب"
        Me.ColHeldReason.FieldName = "Reason"
        Me.ColHeldReason.MinWidth = 170
        Me.ColHeldReason.Name = "ColHeldReason"
        Me.ColHeldReason.Visible = True
        Me.ColHeldReason.VisibleIndex = 3
        Me.ColHeldReason.Width = 200
        '
        'ColHeldAction
        '
        Me.ColHeldAction.AppearanceCell.Options.UseTextOptions = True
        Me.ColHeldAction.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldAction.AppearanceHeader.Options.UseTextOptions = True
        Me.ColHeldAction.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColHeldAction.Caption = "ما العمل"
        Me.ColHeldAction.FieldName = "Action"
        Me.ColHeldAction.MinWidth = 180
        Me.ColHeldAction.Name = "ColHeldAction"
        Me.ColHeldAction.Visible = True
        Me.ColHeldAction.VisibleIndex = 4
        Me.ColHeldAction.Width = 220
        '
        'FrmBranchOutbox
        '
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLine)
        Me.Controls.Add(Me.SyncRow)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.HeadlineLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Margin = New System.Windows.Forms.Padding(3)
        Me.MinimumSize = New System.Drawing.Size(700, 656)
        Me.Name = "FrmBranchOutbox"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "خادم الفرع | صندوق الفرع"
        Me.SyncRow.ResumeLayout(False)
        Me.ModePanel.ResumeLayout(False)
        CType(Me.AlwaysLocalToggle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        CType(Me.CountsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CountsGroup.ResumeLayout(False)
        CType(Me.CountsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CountsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeldGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeldGroup.ResumeLayout(False)
        Me.HeldCommands.ResumeLayout(False)
        CType(Me.HeldGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeldView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HeadlineLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLine As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SyncRow As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SyncButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ModePanel As System.Windows.Forms.Panel
    Friend WithEvents AlwaysLocalToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ModeNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SendButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshNowButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FileButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LinkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CloseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents CountsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CountsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CountsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents HeldGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HeldCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents OpenDocumentButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RetryButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AcceptCompanyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents HeldGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents HeldView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColHeldKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColHeldNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColHeldDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColHeldReason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColHeldAction As DevExpress.XtraGrid.Columns.GridColumn
End Class
