<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceMyWork
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceMyWork))
        Me.pnlLoadingHost = New System.Windows.Forms.Panel()
        Me.progressLoading = New DevExpress.XtraEditors.MarqueeProgressBarControl()
        Me.pnlKpi = New DevExpress.XtraEditors.PanelControl()
        Me.pnlKpiCard = New DevExpress.XtraEditors.PanelControl()
        Me.tblKpi = New System.Windows.Forms.TableLayoutPanel()
        Me.lblKpiCaption1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiCaption2 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiCaption3 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiCaption4 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiValue1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiValue2 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiValue3 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKpiValue4 = New DevExpress.XtraEditors.LabelControl()
        Me.pnlNotice = New DevExpress.XtraEditors.PanelControl()
        Me.pnlNoticeCard = New DevExpress.XtraEditors.PanelControl()
        Me.lblNotice = New DevExpress.XtraEditors.LabelControl()
        Me.btnNoticeRetry = New DevExpress.XtraEditors.SimpleButton()
        Me.tblBody = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlContinue = New DevExpress.XtraEditors.PanelControl()
        Me.gcContinue = New DevExpress.XtraGrid.GridControl()
        Me.gvContinue = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colContinueType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueAccount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueSheet = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueLastSaved = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colContinueStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlContinueHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblContinueTitle = New DevExpress.XtraEditors.LabelControl()
        Me.btnReload = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlSide = New DevExpress.XtraEditors.PanelControl()
        Me.gcQuick = New DevExpress.XtraGrid.GridControl()
        Me.gvQuick = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colQuickIcon = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.repoQuickIcon = New DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit()
        Me.colQuickCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.repoQuickCaption = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.repoCommandCaption = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.lblQuickTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlOrderQueues = New DevExpress.XtraEditors.PanelControl()
        Me.gcOrderQueues = New DevExpress.XtraGrid.GridControl()
        Me.gvOrderQueues = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colOrderQueueCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.repoOrderQueueCaption = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.lblOrderQueuesTitle = New DevExpress.XtraEditors.LabelControl()
        Me.pnlLoadingHost.SuspendLayout()
        CType(Me.progressLoading.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlKpi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlKpi.SuspendLayout()
        CType(Me.pnlKpiCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlKpiCard.SuspendLayout()
        Me.tblKpi.SuspendLayout()
        CType(Me.pnlNotice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNotice.SuspendLayout()
        CType(Me.pnlNoticeCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNoticeCard.SuspendLayout()
        Me.tblBody.SuspendLayout()
        CType(Me.pnlContinue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContinue.SuspendLayout()
        CType(Me.gcContinue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvContinue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlContinueHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContinueHeader.SuspendLayout()
        CType(Me.pnlSide, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSide.SuspendLayout()
        CType(Me.gcQuick, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvQuick, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoQuickIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoQuickCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoCommandCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlOrderQueues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOrderQueues.SuspendLayout()
        CType(Me.gcOrderQueues, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvOrderQueues, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repoOrderQueueCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlLoadingHost
        '
        Me.pnlLoadingHost.Controls.Add(Me.progressLoading)
        Me.pnlLoadingHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLoadingHost.Location = New System.Drawing.Point(4, 0)
        Me.pnlLoadingHost.Name = "pnlLoadingHost"
        Me.pnlLoadingHost.Padding = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.pnlLoadingHost.Size = New System.Drawing.Size(1272, 6)
        Me.pnlLoadingHost.TabIndex = 3
        '
        'progressLoading
        '
        Me.progressLoading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.progressLoading.EditValue = 0
        Me.progressLoading.Location = New System.Drawing.Point(4, 1)
        Me.progressLoading.Name = "progressLoading"
        Me.progressLoading.Properties.AutoHeight = False
        Me.progressLoading.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.progressLoading.Properties.MarqueeAnimationSpeed = 35
        Me.progressLoading.Properties.Stopped = False
        Me.progressLoading.Size = New System.Drawing.Size(1264, 4)
        Me.progressLoading.TabIndex = 0
        Me.progressLoading.TabStop = False
        Me.progressLoading.Visible = False
        '
        'pnlKpi
        '
        Me.pnlKpi.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlKpi.Controls.Add(Me.pnlKpiCard)
        Me.pnlKpi.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlKpi.Location = New System.Drawing.Point(4, 6)
        Me.pnlKpi.Name = "pnlKpi"
        Me.pnlKpi.Padding = New System.Windows.Forms.Padding(4, 4, 4, 0)
        Me.pnlKpi.Size = New System.Drawing.Size(1272, 56)
        Me.pnlKpi.TabIndex = 2
        Me.pnlKpi.Visible = False
        '
        'pnlKpiCard
        '
        Me.pnlKpiCard.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlKpiCard.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlKpiCard.Appearance.Options.UseBackColor = True
        Me.pnlKpiCard.Appearance.Options.UseBorderColor = True
        Me.pnlKpiCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlKpiCard.Controls.Add(Me.tblKpi)
        Me.pnlKpiCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlKpiCard.Location = New System.Drawing.Point(4, 4)
        Me.pnlKpiCard.Name = "pnlKpiCard"
        Me.pnlKpiCard.Size = New System.Drawing.Size(1264, 52)
        Me.pnlKpiCard.TabIndex = 0
        '
        'tblKpi
        '
        Me.tblKpi.BackColor = System.Drawing.Color.White
        Me.tblKpi.ColumnCount = 4
        Me.tblKpi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tblKpi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tblKpi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tblKpi.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tblKpi.Controls.Add(Me.lblKpiCaption1, 0, 0)
        Me.tblKpi.Controls.Add(Me.lblKpiCaption2, 1, 0)
        Me.tblKpi.Controls.Add(Me.lblKpiCaption3, 2, 0)
        Me.tblKpi.Controls.Add(Me.lblKpiCaption4, 3, 0)
        Me.tblKpi.Controls.Add(Me.lblKpiValue1, 0, 1)
        Me.tblKpi.Controls.Add(Me.lblKpiValue2, 1, 1)
        Me.tblKpi.Controls.Add(Me.lblKpiValue3, 2, 1)
        Me.tblKpi.Controls.Add(Me.lblKpiValue4, 3, 1)
        Me.tblKpi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblKpi.Location = New System.Drawing.Point(1, 1)
        Me.tblKpi.Name = "tblKpi"
        Me.tblKpi.RowCount = 2
        Me.tblKpi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 22.0!))
        Me.tblKpi.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblKpi.Size = New System.Drawing.Size(1262, 50)
        Me.tblKpi.TabIndex = 0
        '
        'lblKpiCaption1
        '
        Me.lblKpiCaption1.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblKpiCaption1.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblKpiCaption1.Appearance.Options.UseFont = True
        Me.lblKpiCaption1.Appearance.Options.UseForeColor = True
        Me.lblKpiCaption1.Appearance.Options.UseTextOptions = True
        Me.lblKpiCaption1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiCaption1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblKpiCaption1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiCaption1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiCaption1.Location = New System.Drawing.Point(949, 0)
        Me.lblKpiCaption1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiCaption1.Name = "lblKpiCaption1"
        Me.lblKpiCaption1.Size = New System.Drawing.Size(311, 22)
        Me.lblKpiCaption1.TabIndex = 0
        '
        'lblKpiCaption2
        '
        Me.lblKpiCaption2.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblKpiCaption2.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblKpiCaption2.Appearance.Options.UseFont = True
        Me.lblKpiCaption2.Appearance.Options.UseForeColor = True
        Me.lblKpiCaption2.Appearance.Options.UseTextOptions = True
        Me.lblKpiCaption2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiCaption2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblKpiCaption2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiCaption2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiCaption2.Location = New System.Drawing.Point(634, 0)
        Me.lblKpiCaption2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiCaption2.Name = "lblKpiCaption2"
        Me.lblKpiCaption2.Size = New System.Drawing.Size(311, 22)
        Me.lblKpiCaption2.TabIndex = 1
        '
        'lblKpiCaption3
        '
        Me.lblKpiCaption3.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblKpiCaption3.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblKpiCaption3.Appearance.Options.UseFont = True
        Me.lblKpiCaption3.Appearance.Options.UseForeColor = True
        Me.lblKpiCaption3.Appearance.Options.UseTextOptions = True
        Me.lblKpiCaption3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiCaption3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblKpiCaption3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiCaption3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiCaption3.Location = New System.Drawing.Point(319, 0)
        Me.lblKpiCaption3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiCaption3.Name = "lblKpiCaption3"
        Me.lblKpiCaption3.Size = New System.Drawing.Size(311, 22)
        Me.lblKpiCaption3.TabIndex = 2
        '
        'lblKpiCaption4
        '
        Me.lblKpiCaption4.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblKpiCaption4.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblKpiCaption4.Appearance.Options.UseFont = True
        Me.lblKpiCaption4.Appearance.Options.UseForeColor = True
        Me.lblKpiCaption4.Appearance.Options.UseTextOptions = True
        Me.lblKpiCaption4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiCaption4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.lblKpiCaption4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiCaption4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiCaption4.Location = New System.Drawing.Point(2, 0)
        Me.lblKpiCaption4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiCaption4.Name = "lblKpiCaption4"
        Me.lblKpiCaption4.Size = New System.Drawing.Size(313, 22)
        Me.lblKpiCaption4.TabIndex = 3
        '
        'lblKpiValue1
        '
        Me.lblKpiValue1.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!)
        Me.lblKpiValue1.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblKpiValue1.Appearance.Options.UseFont = True
        Me.lblKpiValue1.Appearance.Options.UseForeColor = True
        Me.lblKpiValue1.Appearance.Options.UseTextOptions = True
        Me.lblKpiValue1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiValue1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblKpiValue1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiValue1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiValue1.Location = New System.Drawing.Point(949, 22)
        Me.lblKpiValue1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiValue1.Name = "lblKpiValue1"
        Me.lblKpiValue1.Size = New System.Drawing.Size(311, 28)
        Me.lblKpiValue1.TabIndex = 4
        '
        'lblKpiValue2
        '
        Me.lblKpiValue2.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!)
        Me.lblKpiValue2.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblKpiValue2.Appearance.Options.UseFont = True
        Me.lblKpiValue2.Appearance.Options.UseForeColor = True
        Me.lblKpiValue2.Appearance.Options.UseTextOptions = True
        Me.lblKpiValue2.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiValue2.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblKpiValue2.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiValue2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiValue2.Location = New System.Drawing.Point(634, 22)
        Me.lblKpiValue2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiValue2.Name = "lblKpiValue2"
        Me.lblKpiValue2.Size = New System.Drawing.Size(311, 28)
        Me.lblKpiValue2.TabIndex = 5
        '
        'lblKpiValue3
        '
        Me.lblKpiValue3.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!)
        Me.lblKpiValue3.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblKpiValue3.Appearance.Options.UseFont = True
        Me.lblKpiValue3.Appearance.Options.UseForeColor = True
        Me.lblKpiValue3.Appearance.Options.UseTextOptions = True
        Me.lblKpiValue3.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiValue3.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblKpiValue3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiValue3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiValue3.Location = New System.Drawing.Point(319, 22)
        Me.lblKpiValue3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiValue3.Name = "lblKpiValue3"
        Me.lblKpiValue3.Size = New System.Drawing.Size(311, 28)
        Me.lblKpiValue3.TabIndex = 6
        '
        'lblKpiValue4
        '
        Me.lblKpiValue4.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!)
        Me.lblKpiValue4.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblKpiValue4.Appearance.Options.UseFont = True
        Me.lblKpiValue4.Appearance.Options.UseForeColor = True
        Me.lblKpiValue4.Appearance.Options.UseTextOptions = True
        Me.lblKpiValue4.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblKpiValue4.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblKpiValue4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblKpiValue4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblKpiValue4.Location = New System.Drawing.Point(2, 22)
        Me.lblKpiValue4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKpiValue4.Name = "lblKpiValue4"
        Me.lblKpiValue4.Size = New System.Drawing.Size(313, 28)
        Me.lblKpiValue4.TabIndex = 7
        '
        'pnlNotice
        '
        Me.pnlNotice.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlNotice.Controls.Add(Me.pnlNoticeCard)
        Me.pnlNotice.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNotice.Location = New System.Drawing.Point(4, 62)
        Me.pnlNotice.Name = "pnlNotice"
        Me.pnlNotice.Padding = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.pnlNotice.Size = New System.Drawing.Size(1272, 42)
        Me.pnlNotice.TabIndex = 1
        Me.pnlNotice.Visible = False
        '
        'pnlNoticeCard
        '
        Me.pnlNoticeCard.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlNoticeCard.Appearance.Options.UseBackColor = True
        Me.pnlNoticeCard.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlNoticeCard.Controls.Add(Me.lblNotice)
        Me.pnlNoticeCard.Controls.Add(Me.btnNoticeRetry)
        Me.pnlNoticeCard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNoticeCard.Location = New System.Drawing.Point(4, 6)
        Me.pnlNoticeCard.Name = "pnlNoticeCard"
        Me.pnlNoticeCard.Padding = New System.Windows.Forms.Padding(8, 3, 12, 3)
        Me.pnlNoticeCard.Size = New System.Drawing.Size(1264, 36)
        Me.pnlNoticeCard.TabIndex = 0
        '
        'lblNotice
        '
        Me.lblNotice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblNotice.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(154, Byte), Integer), CType(CType(52, Byte), Integer), CType(CType(18, Byte), Integer))
        Me.lblNotice.Appearance.Options.UseFont = True
        Me.lblNotice.Appearance.Options.UseForeColor = True
        Me.lblNotice.Appearance.Options.UseTextOptions = True
        Me.lblNotice.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblNotice.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblNotice.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblNotice.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblNotice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotice.Location = New System.Drawing.Point(128, 3)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(1124, 30)
        Me.lblNotice.TabIndex = 0
        '
        'btnNoticeRetry
        '
        Me.btnNoticeRetry.AllowFocus = False
        Me.btnNoticeRetry.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnNoticeRetry.Appearance.Options.UseFont = True
        Me.btnNoticeRetry.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnNoticeRetry.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ReloadSvg"))))
        Me.btnNoticeRetry.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnNoticeRetry.Location = New System.Drawing.Point(8, 3)
        Me.btnNoticeRetry.Name = "btnNoticeRetry"
        Me.btnNoticeRetry.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNoticeRetry.Size = New System.Drawing.Size(120, 30)
        Me.btnNoticeRetry.TabIndex = 1
        Me.btnNoticeRetry.Text = "إعادة المحاولة"
        '
        'tblBody
        '
        Me.tblBody.ColumnCount = 2
        Me.tblBody.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.0!))
        Me.tblBody.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.0!))
        Me.tblBody.Controls.Add(Me.pnlContinue, 0, 0)
        Me.tblBody.Controls.Add(Me.pnlSide, 1, 0)
        Me.tblBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblBody.Location = New System.Drawing.Point(4, 104)
        Me.tblBody.Name = "tblBody"
        Me.tblBody.RowCount = 1
        Me.tblBody.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblBody.Size = New System.Drawing.Size(1272, 548)
        Me.tblBody.TabIndex = 0
        '
        'pnlContinue
        '
        Me.pnlContinue.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlContinue.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlContinue.Appearance.Options.UseBackColor = True
        Me.pnlContinue.Appearance.Options.UseBorderColor = True
        Me.pnlContinue.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlContinue.Controls.Add(Me.gcContinue)
        Me.pnlContinue.Controls.Add(Me.pnlContinueHeader)
        Me.pnlContinue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContinue.Location = New System.Drawing.Point(487, 6)
        Me.pnlContinue.Margin = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.pnlContinue.Name = "pnlContinue"
        Me.pnlContinue.Size = New System.Drawing.Size(781, 542)
        Me.pnlContinue.TabIndex = 0
        '
        'gcContinue
        '
        Me.gcContinue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcContinue.Location = New System.Drawing.Point(1, 41)
        Me.gcContinue.MainView = Me.gvContinue
        Me.gcContinue.Name = "gcContinue"
        Me.gcContinue.Size = New System.Drawing.Size(779, 500)
        Me.gcContinue.TabIndex = 0
        Me.gcContinue.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvContinue})
        '
        'gvContinue
        '
        Me.gvContinue.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvContinue.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvContinue.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvContinue.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvContinue.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvContinue.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvContinue.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gvContinue.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvContinue.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvContinue.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvContinue.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvContinue.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.gvContinue.Appearance.Row.Options.UseFont = True
        Me.gvContinue.Appearance.Row.Options.UseTextOptions = True
        Me.gvContinue.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvContinue.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvContinue.ColumnPanelRowHeight = 30
        Me.gvContinue.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colContinueType, Me.colContinueNo, Me.colContinueAccount, Me.colContinueAmount, Me.colContinueSheet, Me.colContinueDate, Me.colContinueLastSaved, Me.colContinueStatus})
        Me.gvContinue.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.gvContinue.GridControl = Me.gcContinue
        Me.gvContinue.Name = "gvContinue"
        Me.gvContinue.OptionsBehavior.AutoPopulateColumns = False
        Me.gvContinue.OptionsBehavior.Editable = False
        Me.gvContinue.OptionsBehavior.ReadOnly = True
        Me.gvContinue.OptionsCustomization.AllowGroup = False
        Me.gvContinue.OptionsFind.AlwaysVisible = True
        Me.gvContinue.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.gvContinue.OptionsFind.FindFilterColumns = "DocumentTypeName;DocumentNo;AccountName;SheetName;StatusText"
        Me.gvContinue.OptionsFind.FindNullPrompt = "ابحث برقم المستند أو الحساب أو الدفتر..."
        Me.gvContinue.OptionsFind.ShowClearButton = True
        Me.gvContinue.OptionsFind.ShowFindButton = False
        Me.gvContinue.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvContinue.OptionsView.ShowGroupPanel = False
        Me.gvContinue.OptionsView.ShowIndicator = False
        Me.gvContinue.RowHeight = 28
        '
        'colContinueType
        '
        Me.colContinueType.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueType.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueType.Caption = "النوع"
        Me.colContinueType.FieldName = "DocumentTypeName"
        Me.colContinueType.MinWidth = 110
        Me.colContinueType.Name = "colContinueType"
        Me.colContinueType.Visible = True
        Me.colContinueType.VisibleIndex = 0
        Me.colContinueType.Width = 150
        '
        'colContinueNo
        '
        Me.colContinueNo.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueNo.Caption = "الرقم"
        Me.colContinueNo.FieldName = "DocumentNo"
        Me.colContinueNo.MinWidth = 70
        Me.colContinueNo.Name = "colContinueNo"
        Me.colContinueNo.Visible = True
        Me.colContinueNo.VisibleIndex = 1
        Me.colContinueNo.Width = 90
        '
        'colContinueAccount
        '
        Me.colContinueAccount.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueAccount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueAccount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueAccount.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueAccount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueAccount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueAccount.Caption = "الحساب"
        Me.colContinueAccount.FieldName = "AccountName"
        Me.colContinueAccount.MinWidth = 120
        Me.colContinueAccount.Name = "colContinueAccount"
        Me.colContinueAccount.Visible = True
        Me.colContinueAccount.VisibleIndex = 2
        Me.colContinueAccount.Width = 210
        '
        'colContinueAmount
        '
        Me.colContinueAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueAmount.Caption = "المبلغ"
        Me.colContinueAmount.DisplayFormat.FormatString = "N2"
        Me.colContinueAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colContinueAmount.FieldName = "Amount"
        Me.colContinueAmount.MinWidth = 90
        Me.colContinueAmount.Name = "colContinueAmount"
        Me.colContinueAmount.OptionsColumn.AllowShowHide = False
        Me.colContinueAmount.OptionsColumn.ShowInCustomizationForm = False
        Me.colContinueAmount.Width = 110
        '
        'colContinueSheet
        '
        Me.colContinueSheet.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueSheet.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueSheet.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueSheet.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueSheet.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueSheet.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueSheet.Caption = "الدفتر"
        Me.colContinueSheet.FieldName = "SheetName"
        Me.colContinueSheet.MinWidth = 100
        Me.colContinueSheet.Name = "colContinueSheet"
        Me.colContinueSheet.Visible = True
        Me.colContinueSheet.VisibleIndex = 3
        Me.colContinueSheet.Width = 170
        '
        'colContinueDate
        '
        Me.colContinueDate.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueDate.Caption = "التاريخ"
        Me.colContinueDate.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.colContinueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colContinueDate.FieldName = "DocumentDate"
        Me.colContinueDate.MinWidth = 85
        Me.colContinueDate.Name = "colContinueDate"
        Me.colContinueDate.Visible = True
        Me.colContinueDate.VisibleIndex = 4
        Me.colContinueDate.Width = 100
        '
        'colContinueLastSaved
        '
        Me.colContinueLastSaved.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueLastSaved.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueLastSaved.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueLastSaved.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueLastSaved.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueLastSaved.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueLastSaved.Caption = "آخر حفظ"
        Me.colContinueLastSaved.DisplayFormat.FormatString = "dd/MM/yyyy HH:mm"
        Me.colContinueLastSaved.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colContinueLastSaved.FieldName = "LastSaved"
        Me.colContinueLastSaved.MinWidth = 115
        Me.colContinueLastSaved.Name = "colContinueLastSaved"
        Me.colContinueLastSaved.Visible = True
        Me.colContinueLastSaved.VisibleIndex = 5
        Me.colContinueLastSaved.Width = 130
        '
        'colContinueStatus
        '
        Me.colContinueStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colContinueStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colContinueStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colContinueStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colContinueStatus.Caption = "الحالة"
        Me.colContinueStatus.FieldName = "StatusText"
        Me.colContinueStatus.MinWidth = 80
        Me.colContinueStatus.Name = "colContinueStatus"
        Me.colContinueStatus.Visible = True
        Me.colContinueStatus.VisibleIndex = 6
        Me.colContinueStatus.Width = 100
        '
        'pnlContinueHeader
        '
        Me.pnlContinueHeader.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlContinueHeader.Appearance.Options.UseBackColor = True
        Me.pnlContinueHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlContinueHeader.Controls.Add(Me.lblContinueTitle)
        Me.pnlContinueHeader.Controls.Add(Me.btnReload)
        Me.pnlContinueHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlContinueHeader.Location = New System.Drawing.Point(1, 1)
        Me.pnlContinueHeader.Name = "pnlContinueHeader"
        Me.pnlContinueHeader.Padding = New System.Windows.Forms.Padding(6, 5, 12, 5)
        Me.pnlContinueHeader.Size = New System.Drawing.Size(779, 40)
        Me.pnlContinueHeader.TabIndex = 1
        '
        'lblContinueTitle
        '
        Me.lblContinueTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblContinueTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblContinueTitle.Appearance.Options.UseFont = True
        Me.lblContinueTitle.Appearance.Options.UseForeColor = True
        Me.lblContinueTitle.Appearance.Options.UseTextOptions = True
        Me.lblContinueTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblContinueTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblContinueTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblContinueTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblContinueTitle.Location = New System.Drawing.Point(42, 5)
        Me.lblContinueTitle.Name = "lblContinueTitle"
        Me.lblContinueTitle.Size = New System.Drawing.Size(725, 30)
        Me.lblContinueTitle.TabIndex = 0
        Me.lblContinueTitle.Text = "أكمل من حيث توقفت"
        '
        'btnReload
        '
        Me.btnReload.AllowFocus = False
        Me.btnReload.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnReload.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnReload.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ReloadSvg"))))
        Me.btnReload.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnReload.Location = New System.Drawing.Point(6, 5)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnReload.Size = New System.Drawing.Size(36, 30)
        Me.btnReload.TabIndex = 1
        Me.btnReload.ToolTip = "تحديث"
        '
        'pnlSide
        '
        Me.pnlSide.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlSide.Appearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pnlSide.Appearance.Options.UseBackColor = True
        Me.pnlSide.Appearance.Options.UseBorderColor = True
        Me.pnlSide.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlSide.Controls.Add(Me.pnlOrderQueues)
        Me.pnlSide.Controls.Add(Me.gcQuick)
        Me.pnlSide.Controls.Add(Me.lblQuickTitle)
        Me.pnlSide.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSide.Location = New System.Drawing.Point(4, 6)
        Me.pnlSide.Margin = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.pnlSide.Name = "pnlSide"
        Me.pnlSide.Size = New System.Drawing.Size(475, 542)
        Me.pnlSide.TabIndex = 1
        '
        'gcQuick
        '
        Me.gcQuick.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gcQuick.Dock = System.Windows.Forms.DockStyle.Top
        Me.gcQuick.Location = New System.Drawing.Point(1, 41)
        Me.gcQuick.MainView = Me.gvQuick
        Me.gcQuick.Name = "gcQuick"
        Me.gcQuick.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repoQuickCaption, Me.repoQuickIcon, Me.repoCommandCaption})
        Me.gcQuick.Size = New System.Drawing.Size(473, 72)
        Me.gcQuick.TabIndex = 0
        Me.gcQuick.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvQuick})
        '
        'gvQuick
        '
        Me.gvQuick.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.gvQuick.Appearance.Row.Options.UseFont = True
        Me.gvQuick.Appearance.Row.Options.UseTextOptions = True
        Me.gvQuick.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvQuick.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvQuick.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colQuickIcon, Me.colQuickCaption})
        Me.gvQuick.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.gvQuick.GridControl = Me.gcQuick
        Me.gvQuick.Name = "gvQuick"
        Me.gvQuick.OptionsBehavior.AutoPopulateColumns = False
        Me.gvQuick.OptionsBehavior.Editable = False
        Me.gvQuick.OptionsBehavior.ReadOnly = True
        Me.gvQuick.OptionsCustomization.AllowColumnMoving = False
        Me.gvQuick.OptionsCustomization.AllowColumnResizing = False
        Me.gvQuick.OptionsCustomization.AllowFilter = False
        Me.gvQuick.OptionsCustomization.AllowGroup = False
        Me.gvQuick.OptionsCustomization.AllowSort = False
        Me.gvQuick.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.gvQuick.OptionsFind.FindFilterColumns = "Caption"
        Me.gvQuick.OptionsFind.FindNullPrompt = "ابحث باسم الأمر..."
        Me.gvQuick.OptionsFind.ShowClearButton = True
        Me.gvQuick.OptionsFind.ShowFindButton = False
        Me.gvQuick.OptionsMenu.EnableColumnMenu = False
        Me.gvQuick.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvQuick.OptionsSelection.EnableAppearanceHotTrackedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvQuick.OptionsView.ShowColumnHeaders = False
        Me.gvQuick.OptionsView.ShowGroupPanel = False
        Me.gvQuick.OptionsView.ShowIndicator = False
        Me.gvQuick.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvQuick.RowHeight = 32
        '
        'colQuickIcon
        '
        Me.colQuickIcon.AppearanceCell.Options.UseTextOptions = True
        Me.colQuickIcon.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuickIcon.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuickIcon.AppearanceHeader.Options.UseTextOptions = True
        Me.colQuickIcon.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuickIcon.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuickIcon.Caption = "الأيقونة"
        Me.colQuickIcon.ColumnEdit = Me.repoQuickIcon
        Me.colQuickIcon.FieldName = "Icon"
        Me.colQuickIcon.MaxWidth = 40
        Me.colQuickIcon.MinWidth = 40
        Me.colQuickIcon.Name = "colQuickIcon"
        Me.colQuickIcon.OptionsColumn.AllowFocus = False
        Me.colQuickIcon.OptionsColumn.FixedWidth = True
        Me.colQuickIcon.OptionsColumn.ShowInCustomizationForm = False
        Me.colQuickIcon.Width = 40
        '
        'repoQuickIcon
        '
        Me.repoQuickIcon.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.repoQuickIcon.Name = "repoQuickIcon"
        Me.repoQuickIcon.NullText = " "
        Me.repoQuickIcon.PictureStoreMode = DevExpress.XtraEditors.Controls.PictureStoreMode.Image
        Me.repoQuickIcon.ReadOnly = True
        Me.repoQuickIcon.ShowMenu = False
        Me.repoQuickIcon.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Squeeze
        '
        'colQuickCaption
        '
        Me.colQuickCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colQuickCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.colQuickCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuickCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colQuickCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuickCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuickCaption.Caption = "جديد سريع"
        Me.colQuickCaption.ColumnEdit = Me.repoQuickCaption
        Me.colQuickCaption.FieldName = "Caption"
        Me.colQuickCaption.Name = "colQuickCaption"
        Me.colQuickCaption.Visible = True
        Me.colQuickCaption.VisibleIndex = 0
        Me.colQuickCaption.Width = 440
        '
        'repoQuickCaption
        '
        Me.repoQuickCaption.AutoHeight = False
        Me.repoQuickCaption.ContextImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("QuickNewSvg"))))
        Me.repoQuickCaption.ContextImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.repoQuickCaption.Name = "repoQuickCaption"
        Me.repoQuickCaption.ReadOnly = True
        '
        'repoCommandCaption
        '
        Me.repoCommandCaption.AutoHeight = False
        Me.repoCommandCaption.Name = "repoCommandCaption"
        Me.repoCommandCaption.ReadOnly = True
        '
        'lblQuickTitle
        '
        Me.lblQuickTitle.Appearance.BackColor = System.Drawing.Color.White
        Me.lblQuickTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblQuickTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblQuickTitle.Appearance.Options.UseBackColor = True
        Me.lblQuickTitle.Appearance.Options.UseFont = True
        Me.lblQuickTitle.Appearance.Options.UseForeColor = True
        Me.lblQuickTitle.Appearance.Options.UseTextOptions = True
        Me.lblQuickTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblQuickTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblQuickTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblQuickTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblQuickTitle.Location = New System.Drawing.Point(1, 1)
        Me.lblQuickTitle.Name = "lblQuickTitle"
        Me.lblQuickTitle.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.lblQuickTitle.Size = New System.Drawing.Size(473, 40)
        Me.lblQuickTitle.TabIndex = 1
        Me.lblQuickTitle.Text = "جديد سريع"
        '
        'pnlOrderQueues
        '
        Me.pnlOrderQueues.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlOrderQueues.Appearance.Options.UseBackColor = True
        Me.pnlOrderQueues.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlOrderQueues.Controls.Add(Me.gcOrderQueues)
        Me.pnlOrderQueues.Controls.Add(Me.lblOrderQueuesTitle)
        Me.pnlOrderQueues.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOrderQueues.Location = New System.Drawing.Point(1, 113)
        Me.pnlOrderQueues.Name = "pnlOrderQueues"
        Me.pnlOrderQueues.Size = New System.Drawing.Size(473, 166)
        Me.pnlOrderQueues.TabIndex = 2
        Me.pnlOrderQueues.Visible = False
        '
        'gcOrderQueues
        '
        Me.gcOrderQueues.Cursor = System.Windows.Forms.Cursors.Hand
        Me.gcOrderQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcOrderQueues.Location = New System.Drawing.Point(0, 36)
        Me.gcOrderQueues.MainView = Me.gvOrderQueues
        Me.gcOrderQueues.Name = "gcOrderQueues"
        Me.gcOrderQueues.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repoOrderQueueCaption})
        Me.gcOrderQueues.Size = New System.Drawing.Size(473, 130)
        Me.gcOrderQueues.TabIndex = 0
        Me.gcOrderQueues.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvOrderQueues})
        '
        'gvOrderQueues
        '
        Me.gvOrderQueues.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.gvOrderQueues.Appearance.Row.Options.UseFont = True
        Me.gvOrderQueues.Appearance.Row.Options.UseTextOptions = True
        Me.gvOrderQueues.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvOrderQueues.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvOrderQueues.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colOrderQueueCaption})
        Me.gvOrderQueues.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.gvOrderQueues.GridControl = Me.gcOrderQueues
        Me.gvOrderQueues.Name = "gvOrderQueues"
        Me.gvOrderQueues.OptionsBehavior.AutoPopulateColumns = False
        Me.gvOrderQueues.OptionsBehavior.Editable = False
        Me.gvOrderQueues.OptionsBehavior.ReadOnly = True
        Me.gvOrderQueues.OptionsCustomization.AllowColumnMoving = False
        Me.gvOrderQueues.OptionsCustomization.AllowFilter = False
        Me.gvOrderQueues.OptionsCustomization.AllowGroup = False
        Me.gvOrderQueues.OptionsCustomization.AllowSort = False
        Me.gvOrderQueues.OptionsMenu.EnableColumnMenu = False
        Me.gvOrderQueues.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvOrderQueues.OptionsSelection.EnableAppearanceHotTrackedRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.gvOrderQueues.OptionsView.ShowColumnHeaders = False
        Me.gvOrderQueues.OptionsView.ShowGroupPanel = False
        Me.gvOrderQueues.OptionsView.ShowIndicator = False
        Me.gvOrderQueues.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvOrderQueues.RowHeight = 32
        '
        'colOrderQueueCaption
        '
        Me.colOrderQueueCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colOrderQueueCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.colOrderQueueCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOrderQueueCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colOrderQueueCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOrderQueueCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOrderQueueCaption.Caption = "الأوامر"
        Me.colOrderQueueCaption.ColumnEdit = Me.repoOrderQueueCaption
        Me.colOrderQueueCaption.FieldName = "Caption"
        Me.colOrderQueueCaption.Name = "colOrderQueueCaption"
        Me.colOrderQueueCaption.Visible = True
        Me.colOrderQueueCaption.VisibleIndex = 0
        Me.colOrderQueueCaption.Width = 440
        '
        'repoOrderQueueCaption
        '
        Me.repoOrderQueueCaption.AutoHeight = False
        Me.repoOrderQueueCaption.ContextImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OrderQueueSvg"))))
        Me.repoOrderQueueCaption.ContextImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.repoOrderQueueCaption.Name = "repoOrderQueueCaption"
        Me.repoOrderQueueCaption.ReadOnly = True
        '
        'lblOrderQueuesTitle
        '
        Me.lblOrderQueuesTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblOrderQueuesTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblOrderQueuesTitle.Appearance.Options.UseFont = True
        Me.lblOrderQueuesTitle.Appearance.Options.UseForeColor = True
        Me.lblOrderQueuesTitle.Appearance.Options.UseTextOptions = True
        Me.lblOrderQueuesTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblOrderQueuesTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblOrderQueuesTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblOrderQueuesTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblOrderQueuesTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblOrderQueuesTitle.Name = "lblOrderQueuesTitle"
        Me.lblOrderQueuesTitle.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.lblOrderQueuesTitle.Size = New System.Drawing.Size(473, 36)
        Me.lblOrderQueuesTitle.TabIndex = 1
        Me.lblOrderQueuesTitle.Text = "الأوامر"
        '
        'UcWorkspaceMyWork
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.tblBody)
        Me.Controls.Add(Me.pnlNotice)
        Me.Controls.Add(Me.pnlKpi)
        Me.Controls.Add(Me.pnlLoadingHost)
        Me.Name = "UcWorkspaceMyWork"
        Me.Padding = New System.Windows.Forms.Padding(4, 0, 4, 8)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1280, 660)
        Me.pnlLoadingHost.ResumeLayout(False)
        CType(Me.progressLoading.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlKpi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlKpi.ResumeLayout(False)
        CType(Me.pnlKpiCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlKpiCard.ResumeLayout(False)
        Me.tblKpi.ResumeLayout(False)
        CType(Me.pnlNotice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNotice.ResumeLayout(False)
        CType(Me.pnlNoticeCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNoticeCard.ResumeLayout(False)
        Me.tblBody.ResumeLayout(False)
        CType(Me.pnlContinue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContinue.ResumeLayout(False)
        CType(Me.gcContinue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvContinue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlContinueHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContinueHeader.ResumeLayout(False)
        CType(Me.pnlSide, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSide.ResumeLayout(False)
        CType(Me.gcQuick, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvQuick, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoQuickIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoQuickCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoCommandCaption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlOrderQueues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOrderQueues.ResumeLayout(False)
        CType(Me.gcOrderQueues, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvOrderQueues, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repoOrderQueueCaption, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlLoadingHost As Panel
    Friend WithEvents progressLoading As DevExpress.XtraEditors.MarqueeProgressBarControl
    Friend WithEvents pnlKpi As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlKpiCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tblKpi As TableLayoutPanel
    Friend WithEvents lblKpiCaption1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiCaption2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiCaption3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiCaption4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiValue1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiValue2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiValue3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblKpiValue4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlNotice As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlNoticeCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblNotice As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnNoticeRetry As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents tblBody As TableLayoutPanel
    Friend WithEvents pnlContinue As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcContinue As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvContinue As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colContinueType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueAccount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueSheet As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueLastSaved As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colContinueStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnlContinueHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblContinueTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnReload As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pnlSide As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcQuick As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvQuick As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colQuickIcon As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents repoQuickIcon As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents colQuickCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents repoQuickCaption As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents repoCommandCaption As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents lblQuickTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlOrderQueues As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcOrderQueues As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvOrderQueues As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colOrderQueueCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents repoOrderQueueCaption As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents lblOrderQueuesTitle As DevExpress.XtraEditors.LabelControl

End Class
