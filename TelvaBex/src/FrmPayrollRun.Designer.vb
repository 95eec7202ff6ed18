Partial Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmPayrollRun))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.BtnBioTimeCheck = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRuns = New DevExpress.XtraEditors.SimpleButton()
        Me.LblSummary = New DevExpress.XtraEditors.LabelControl()
        Me.RunNote = New DevExpress.XtraEditors.MemoEdit()
        Me.PayrollGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPayrollGroup = New DevExpress.XtraEditors.LabelControl()
        Me.LblRunNote = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodTo = New DevExpress.XtraEditors.DateEdit()
        Me.LblPeriodTo = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodFrom = New DevExpress.XtraEditors.DateEdit()
        Me.LblPeriodFrom = New DevExpress.XtraEditors.LabelControl()
        Me.PayrollMonth = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPayrollMonth = New DevExpress.XtraEditors.LabelControl()
        Me.PayrollYear = New DevExpress.XtraEditors.DateEdit()
        Me.LblPayrollYear = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControlBottom = New DevExpress.XtraEditors.PanelControl()
        Me.BtnEmployeeComponents = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLines = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenQaid = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPost = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnComponentTypes = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApprove = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteRun = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveDraft = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPreview = New DevExpress.XtraEditors.SimpleButton()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.GroupControlLines = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlLines = New DevExpress.XtraGrid.GridControl()
        Me.GridViewLines = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupControlComponents = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlComponents = New DevExpress.XtraGrid.GridControl()
        Me.GridViewComponents = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PanelControlComponentActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnDeleteComponent = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnQuickDeduction = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnQuickEarning = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.RunNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PayrollGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PayrollMonth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PayrollYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PayrollYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControlBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControlBottom.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel1.SuspendLayout()
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.Panel2.SuspendLayout()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.GroupControlLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlLines.SuspendLayout()
        CType(Me.GridControlLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControlComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlComponents.SuspendLayout()
        CType(Me.GridControlComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewComponents, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControlComponentActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControlComponentActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(1078, 136)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BtnBioTimeCheck)
        Me.GroupControl1.Controls.Add(Me.BtnRuns)
        Me.GroupControl1.Controls.Add(Me.LblSummary)
        Me.GroupControl1.Controls.Add(Me.RunNote)
        Me.GroupControl1.Controls.Add(Me.PayrollGroup)
        Me.GroupControl1.Controls.Add(Me.LblPayrollGroup)
        Me.GroupControl1.Controls.Add(Me.LblRunNote)
        Me.GroupControl1.Controls.Add(Me.PeriodTo)
        Me.GroupControl1.Controls.Add(Me.LblPeriodTo)
        Me.GroupControl1.Controls.Add(Me.PeriodFrom)
        Me.GroupControl1.Controls.Add(Me.LblPeriodFrom)
        Me.GroupControl1.Controls.Add(Me.PayrollMonth)
        Me.GroupControl1.Controls.Add(Me.LblPayrollMonth)
        Me.GroupControl1.Controls.Add(Me.PayrollYear)
        Me.GroupControl1.Controls.Add(Me.LblPayrollYear)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(-4, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1082, 135)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات كشف المرتبات"
        '
        'BtnBioTimeCheck
        '
        Me.BtnBioTimeCheck.ImageOptions.SvgImage = CType(resources.GetObject("BtnBioTimeCheck.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBioTimeCheck.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.BtnBioTimeCheck.Location = New System.Drawing.Point(12, 25)
        Me.BtnBioTimeCheck.Name = "BtnBioTimeCheck"
        Me.BtnBioTimeCheck.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBioTimeCheck.Size = New System.Drawing.Size(110, 31)
        Me.BtnBioTimeCheck.TabIndex = 11
        Me.BtnBioTimeCheck.Text = "فحص البصمة"
        Me.BtnBioTimeCheck.ToolTip = "فحص إعدادت جهاز البصمة"
        '
        'BtnRuns
        '
        Me.BtnRuns.ImageOptions.SvgImage = CType(resources.GetObject("BtnRuns.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRuns.ImageOptions.SvgImageSize = New System.Drawing.Size(30, 30)
        Me.BtnRuns.Location = New System.Drawing.Point(128, 25)
        Me.BtnRuns.Name = "BtnRuns"
        Me.BtnRuns.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRuns.Size = New System.Drawing.Size(117, 31)
        Me.BtnRuns.TabIndex = 6
        Me.BtnRuns.TabStop = False
        Me.BtnRuns.Text = "سجل الكشوفات"
        Me.BtnRuns.ToolTip = "سجل كشوفات المرتبات"
        '
        'LblSummary
        '
        Me.LblSummary.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblSummary.Appearance.Options.UseFont = True
        Me.LblSummary.Appearance.Options.UseTextOptions = True
        Me.LblSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSummary.Location = New System.Drawing.Point(12, 101)
        Me.LblSummary.Name = "LblSummary"
        Me.LblSummary.Size = New System.Drawing.Size(790, 24)
        Me.LblSummary.TabIndex = 10
        Me.LblSummary.Text = "الإجمالي: 0.000 | الموظفون: 0 | مشاكل: 0"
        '
        'RunNote
        '
        Me.RunNote.Location = New System.Drawing.Point(12, 58)
        Me.RunNote.Name = "RunNote"
        Me.RunNote.Properties.Appearance.Options.UseTextOptions = True
        Me.RunNote.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RunNote.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RunNote.Size = New System.Drawing.Size(820, 37)
        Me.RunNote.TabIndex = 9
        '
        'PayrollGroup
        '
        Me.PayrollGroup.Location = New System.Drawing.Point(886, 63)
        Me.PayrollGroup.Name = "PayrollGroup"
        Me.PayrollGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.PayrollGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PayrollGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PayrollGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PayrollGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PayrollGroup.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PayrollGroup.Size = New System.Drawing.Size(130, 22)
        Me.PayrollGroup.TabIndex = 12
        Me.PayrollGroup.ToolTip = "مجموعة الموظفين في كشف المرتبات"
        '
        'LblPayrollGroup
        '
        Me.LblPayrollGroup.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblPayrollGroup.Appearance.Options.UseFont = True
        Me.LblPayrollGroup.Appearance.Options.UseTextOptions = True
        Me.LblPayrollGroup.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPayrollGroup.Location = New System.Drawing.Point(1022, 68)
        Me.LblPayrollGroup.Name = "LblPayrollGroup"
        Me.LblPayrollGroup.Size = New System.Drawing.Size(49, 13)
        Me.LblPayrollGroup.TabIndex = 13
        Me.LblPayrollGroup.Text = "المجموعة :"
        '
        'LblRunNote
        '
        Me.LblRunNote.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblRunNote.Appearance.Options.UseFont = True
        Me.LblRunNote.Appearance.Options.UseTextOptions = True
        Me.LblRunNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblRunNote.Location = New System.Drawing.Point(838, 68)
        Me.LblRunNote.Name = "LblRunNote"
        Me.LblRunNote.Size = New System.Drawing.Size(31, 13)
        Me.LblRunNote.TabIndex = 8
        Me.LblRunNote.Text = "البيان :"
        '
        'PeriodTo
        '
        Me.PeriodTo.EditValue = Nothing
        Me.PeriodTo.Location = New System.Drawing.Point(321, 29)
        Me.PeriodTo.Name = "PeriodTo"
        Me.PeriodTo.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodTo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PeriodTo.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PeriodTo.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodTo.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodTo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodTo.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.PeriodTo.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PeriodTo.Size = New System.Drawing.Size(130, 22)
        Me.PeriodTo.TabIndex = 7
        '
        'LblPeriodTo
        '
        Me.LblPeriodTo.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblPeriodTo.Appearance.Options.UseFont = True
        Me.LblPeriodTo.Appearance.Options.UseTextOptions = True
        Me.LblPeriodTo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPeriodTo.Location = New System.Drawing.Point(457, 34)
        Me.LblPeriodTo.Name = "LblPeriodTo"
        Me.LblPeriodTo.Size = New System.Drawing.Size(48, 13)
        Me.LblPeriodTo.TabIndex = 6
        Me.LblPeriodTo.Text = "إلى تاريخ :"
        '
        'PeriodFrom
        '
        Me.PeriodFrom.EditValue = Nothing
        Me.PeriodFrom.Location = New System.Drawing.Point(515, 29)
        Me.PeriodFrom.Name = "PeriodFrom"
        Me.PeriodFrom.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodFrom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PeriodFrom.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PeriodFrom.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodFrom.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodFrom.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodFrom.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.PeriodFrom.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PeriodFrom.Size = New System.Drawing.Size(130, 22)
        Me.PeriodFrom.TabIndex = 5
        '
        'LblPeriodFrom
        '
        Me.LblPeriodFrom.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblPeriodFrom.Appearance.Options.UseFont = True
        Me.LblPeriodFrom.Appearance.Options.UseTextOptions = True
        Me.LblPeriodFrom.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPeriodFrom.Location = New System.Drawing.Point(651, 34)
        Me.LblPeriodFrom.Name = "LblPeriodFrom"
        Me.LblPeriodFrom.Size = New System.Drawing.Size(45, 13)
        Me.LblPeriodFrom.TabIndex = 4
        Me.LblPeriodFrom.Text = "من تاريخ :"
        '
        'PayrollMonth
        '
        Me.PayrollMonth.Location = New System.Drawing.Point(702, 29)
        Me.PayrollMonth.Name = "PayrollMonth"
        Me.PayrollMonth.Properties.Appearance.Options.UseTextOptions = True
        Me.PayrollMonth.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PayrollMonth.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PayrollMonth.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PayrollMonth.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.PayrollMonth.Size = New System.Drawing.Size(130, 22)
        Me.PayrollMonth.TabIndex = 3
        '
        'LblPayrollMonth
        '
        Me.LblPayrollMonth.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblPayrollMonth.Appearance.Options.UseFont = True
        Me.LblPayrollMonth.Appearance.Options.UseTextOptions = True
        Me.LblPayrollMonth.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPayrollMonth.Location = New System.Drawing.Point(838, 34)
        Me.LblPayrollMonth.Name = "LblPayrollMonth"
        Me.LblPayrollMonth.Size = New System.Drawing.Size(33, 13)
        Me.LblPayrollMonth.TabIndex = 2
        Me.LblPayrollMonth.Text = "الشهر :"
        '
        'PayrollYear
        '
        Me.PayrollYear.EditValue = Nothing
        Me.PayrollYear.Location = New System.Drawing.Point(886, 29)
        Me.PayrollYear.Name = "PayrollYear"
        Me.PayrollYear.Properties.Appearance.Options.UseTextOptions = True
        Me.PayrollYear.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PayrollYear.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PayrollYear.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PayrollYear.Properties.DisplayFormat.FormatString = "yyyy"
        Me.PayrollYear.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PayrollYear.Properties.EditFormat.FormatString = "yyyy"
        Me.PayrollYear.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PayrollYear.Properties.Mask.EditMask = "yyyy"
        Me.PayrollYear.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PayrollYear.Size = New System.Drawing.Size(130, 22)
        Me.PayrollYear.TabIndex = 1
        '
        'LblPayrollYear
        '
        Me.LblPayrollYear.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LblPayrollYear.Appearance.Options.UseFont = True
        Me.LblPayrollYear.Appearance.Options.UseTextOptions = True
        Me.LblPayrollYear.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPayrollYear.Location = New System.Drawing.Point(1022, 34)
        Me.LblPayrollYear.Name = "LblPayrollYear"
        Me.LblPayrollYear.Size = New System.Drawing.Size(32, 13)
        Me.LblPayrollYear.TabIndex = 0
        Me.LblPayrollYear.Text = "السنة :"
        '
        'PanelControlBottom
        '
        Me.PanelControlBottom.Controls.Add(Me.BtnEmployeeComponents)
        Me.PanelControlBottom.Controls.Add(Me.BtnLines)
        Me.PanelControlBottom.Controls.Add(Me.BtnOpenQaid)
        Me.PanelControlBottom.Controls.Add(Me.BtnPost)
        Me.PanelControlBottom.Controls.Add(Me.BtnComponentTypes)
        Me.PanelControlBottom.Controls.Add(Me.BtnPrint)
        Me.PanelControlBottom.Controls.Add(Me.BtnApprove)
        Me.PanelControlBottom.Controls.Add(Me.BtnDeleteRun)
        Me.PanelControlBottom.Controls.Add(Me.BtnSaveDraft)
        Me.PanelControlBottom.Controls.Add(Me.BtnPreview)
        Me.PanelControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControlBottom.Location = New System.Drawing.Point(0, 636)
        Me.PanelControlBottom.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControlBottom.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControlBottom.Name = "PanelControlBottom"
        Me.PanelControlBottom.Size = New System.Drawing.Size(1078, 45)
        Me.PanelControlBottom.TabIndex = 1
        '
        'BtnEmployeeComponents
        '
        Me.BtnEmployeeComponents.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnEmployeeComponents.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnEmployeeComponents.ImageOptions.SvgImage = CType(resources.GetObject("BtnEmployeeComponents.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEmployeeComponents.Location = New System.Drawing.Point(53, 2)
        Me.BtnEmployeeComponents.Name = "BtnEmployeeComponents"
        Me.BtnEmployeeComponents.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEmployeeComponents.Size = New System.Drawing.Size(51, 41)
        Me.BtnEmployeeComponents.TabIndex = 9
        Me.BtnEmployeeComponents.TabStop = False
        Me.BtnEmployeeComponents.Text = "بنود الموظفين"
        Me.BtnEmployeeComponents.ToolTip = "بنود الموظفين"
        '
        'BtnLines
        '
        Me.BtnLines.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnLines.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnLines.ImageOptions.SvgImage = CType(resources.GetObject("BtnLines.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnLines.Location = New System.Drawing.Point(668, 2)
        Me.BtnLines.Name = "BtnLines"
        Me.BtnLines.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLines.Size = New System.Drawing.Size(51, 41)
        Me.BtnLines.TabIndex = 7
        Me.BtnLines.TabStop = False
        Me.BtnLines.Text = "سطور الكشف"
        Me.BtnLines.ToolTip = "سطور الكشف"
        Me.BtnLines.Visible = False
        '
        'BtnOpenQaid
        '
        Me.BtnOpenQaid.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOpenQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnOpenQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenQaid.Location = New System.Drawing.Point(719, 2)
        Me.BtnOpenQaid.Name = "BtnOpenQaid"
        Me.BtnOpenQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnOpenQaid.TabIndex = 4
        Me.BtnOpenQaid.TabStop = False
        Me.BtnOpenQaid.Text = "فتح القيد"
        Me.BtnOpenQaid.ToolTip = "فتح القيد"
        '
        'BtnPost
        '
        Me.BtnPost.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPost.ImageOptions.SvgImage = CType(resources.GetObject("BtnPost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPost.Location = New System.Drawing.Point(770, 2)
        Me.BtnPost.Name = "BtnPost"
        Me.BtnPost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPost.Size = New System.Drawing.Size(51, 41)
        Me.BtnPost.TabIndex = 3
        Me.BtnPost.TabStop = False
        Me.BtnPost.Text = "إنشاء القيد"
        Me.BtnPost.ToolTip = "إنشاء القيد"
        '
        'BtnComponentTypes
        '
        Me.BtnComponentTypes.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnComponentTypes.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnComponentTypes.ImageOptions.SvgImage = CType(resources.GetObject("BtnComponentTypes.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnComponentTypes.ImageOptions.SvgImageSize = New System.Drawing.Size(30, 30)
        Me.BtnComponentTypes.Location = New System.Drawing.Point(2, 2)
        Me.BtnComponentTypes.Name = "BtnComponentTypes"
        Me.BtnComponentTypes.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnComponentTypes.Size = New System.Drawing.Size(51, 41)
        Me.BtnComponentTypes.TabIndex = 8
        Me.BtnComponentTypes.TabStop = False
        Me.BtnComponentTypes.Text = "بنود المرتبات"
        Me.BtnComponentTypes.ToolTip = "بنود المرتبات"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(821, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 5
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة"
        '
        'BtnApprove
        '
        Me.BtnApprove.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnApprove.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnApprove.ImageOptions.SvgImage = CType(resources.GetObject("BtnApprove.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnApprove.Location = New System.Drawing.Point(872, 2)
        Me.BtnApprove.Name = "BtnApprove"
        Me.BtnApprove.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApprove.Size = New System.Drawing.Size(51, 41)
        Me.BtnApprove.TabIndex = 2
        Me.BtnApprove.TabStop = False
        Me.BtnApprove.Text = "اعتماد كشف المرتبات"
        Me.BtnApprove.ToolTip = "اعتماد كشف المرتبات"
        '
        'BtnDeleteRun
        '
        Me.BtnDeleteRun.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDeleteRun.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnDeleteRun.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteRun.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDeleteRun.Location = New System.Drawing.Point(923, 2)
        Me.BtnDeleteRun.Name = "BtnDeleteRun"
        Me.BtnDeleteRun.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeleteRun.Size = New System.Drawing.Size(51, 41)
        Me.BtnDeleteRun.TabIndex = 10
        Me.BtnDeleteRun.TabStop = False
        Me.BtnDeleteRun.Text = "حذف كشف المرتبات"
        Me.BtnDeleteRun.ToolTip = "حذف كشف المرتبات"
        '
        'BtnSaveDraft
        '
        Me.BtnSaveDraft.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSaveDraft.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnSaveDraft.ImageOptions.SvgImage = CType(resources.GetObject("BtnSaveDraft.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSaveDraft.Location = New System.Drawing.Point(974, 2)
        Me.BtnSaveDraft.Name = "BtnSaveDraft"
        Me.BtnSaveDraft.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSaveDraft.Size = New System.Drawing.Size(51, 41)
        Me.BtnSaveDraft.TabIndex = 1
        Me.BtnSaveDraft.TabStop = False
        Me.BtnSaveDraft.Text = "اعتماد كشف المرتبات كمسودة"
        Me.BtnSaveDraft.ToolTip = "اعتماد كشف المرتبات كمسودة"
        '
        'BtnPreview
        '
        Me.BtnPreview.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPreview.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPreview.ImageOptions.SvgImage = CType(resources.GetObject("BtnPreview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPreview.ImageOptions.SvgImageSize = New System.Drawing.Size(30, 30)
        Me.BtnPreview.Location = New System.Drawing.Point(1025, 2)
        Me.BtnPreview.Name = "BtnPreview"
        Me.BtnPreview.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPreview.Size = New System.Drawing.Size(51, 41)
        Me.BtnPreview.TabIndex = 0
        Me.BtnPreview.TabStop = False
        Me.BtnPreview.Text = "جلب بيانات اعتماد كشف المرتبات وإحتساب مرتبات الموظفين"
        Me.BtnPreview.ToolTip = "جلب بيانات كشف المرتبات وإحتساب مرتبات الموظفين"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 136)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.GroupControlLines)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupControlComponents)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(1078, 500)
        Me.SplitContainerControl1.SplitterPosition = 252
        Me.SplitContainerControl1.TabIndex = 2
        '
        'GroupControlLines
        '
        Me.GroupControlLines.Controls.Add(Me.GridControlLines)
        Me.GroupControlLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlLines.Location = New System.Drawing.Point(0, 0)
        Me.GroupControlLines.Name = "GroupControlLines"
        Me.GroupControlLines.Size = New System.Drawing.Size(1078, 252)
        Me.GroupControlLines.TabIndex = 0
        Me.GroupControlLines.Text = "سجل كشوف المرتبات"
        '
        'GridControlLines
        '
        Me.GridControlLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlLines.Location = New System.Drawing.Point(2, 22)
        Me.GridControlLines.MainView = Me.GridViewLines
        Me.GridControlLines.Name = "GridControlLines"
        Me.GridControlLines.Size = New System.Drawing.Size(1074, 228)
        Me.GridControlLines.TabIndex = 0
        Me.GridControlLines.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewLines})
        '
        'GridViewLines
        '
        Me.GridViewLines.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewLines.GridControl = Me.GridControlLines
        Me.GridViewLines.Name = "GridViewLines"
        Me.GridViewLines.OptionsFind.AlwaysVisible = True
        Me.GridViewLines.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewLines.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewLines.OptionsView.ShowAutoFilterRow = True
        '
        'GroupControlComponents
        '
        Me.GroupControlComponents.Controls.Add(Me.GridControlComponents)
        Me.GroupControlComponents.Controls.Add(Me.PanelControlComponentActions)
        Me.GroupControlComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlComponents.Location = New System.Drawing.Point(0, 0)
        Me.GroupControlComponents.Name = "GroupControlComponents"
        Me.GroupControlComponents.Size = New System.Drawing.Size(1078, 236)
        Me.GroupControlComponents.TabIndex = 0
        Me.GroupControlComponents.Text = "حركة مرتب الموظف"
        '
        'GridControlComponents
        '
        Me.GridControlComponents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlComponents.Location = New System.Drawing.Point(2, 59)
        Me.GridControlComponents.MainView = Me.GridViewComponents
        Me.GridControlComponents.Name = "GridControlComponents"
        Me.GridControlComponents.Size = New System.Drawing.Size(1074, 175)
        Me.GridControlComponents.TabIndex = 0
        Me.GridControlComponents.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewComponents})
        '
        'GridViewComponents
        '
        Me.GridViewComponents.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewComponents.GridControl = Me.GridControlComponents
        Me.GridViewComponents.Name = "GridViewComponents"
        Me.GridViewComponents.OptionsBehavior.Editable = False
        Me.GridViewComponents.OptionsFind.AlwaysVisible = True
        Me.GridViewComponents.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewComponents.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewComponents.OptionsView.ShowAutoFilterRow = True
        '
        'PanelControlComponentActions
        '
        Me.PanelControlComponentActions.Controls.Add(Me.BtnDeleteComponent)
        Me.PanelControlComponentActions.Controls.Add(Me.BtnQuickDeduction)
        Me.PanelControlComponentActions.Controls.Add(Me.BtnQuickEarning)
        Me.PanelControlComponentActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControlComponentActions.Location = New System.Drawing.Point(2, 22)
        Me.PanelControlComponentActions.Name = "PanelControlComponentActions"
        Me.PanelControlComponentActions.Size = New System.Drawing.Size(1074, 37)
        Me.PanelControlComponentActions.TabIndex = 1
        '
        'BtnDeleteComponent
        '
        Me.BtnDeleteComponent.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDeleteComponent.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnDeleteComponent.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteComponent.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDeleteComponent.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDeleteComponent.Location = New System.Drawing.Point(988, 2)
        Me.BtnDeleteComponent.Name = "BtnDeleteComponent"
        Me.BtnDeleteComponent.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeleteComponent.Size = New System.Drawing.Size(28, 33)
        Me.BtnDeleteComponent.TabIndex = 2
        Me.BtnDeleteComponent.TabStop = False
        Me.BtnDeleteComponent.Text = "حذف بند"
        Me.BtnDeleteComponent.ToolTip = "حذف بند"
        '
        'BtnQuickDeduction
        '
        Me.BtnQuickDeduction.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnQuickDeduction.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnQuickDeduction.ImageOptions.SvgImage = CType(resources.GetObject("BtnQuickDeduction.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnQuickDeduction.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnQuickDeduction.Location = New System.Drawing.Point(1016, 2)
        Me.BtnQuickDeduction.Name = "BtnQuickDeduction"
        Me.BtnQuickDeduction.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnQuickDeduction.Size = New System.Drawing.Size(28, 33)
        Me.BtnQuickDeduction.TabIndex = 1
        Me.BtnQuickDeduction.TabStop = False
        Me.BtnQuickDeduction.Text = "استقطاع"
        Me.BtnQuickDeduction.ToolTip = "استقطاع"
        Me.BtnQuickDeduction.Visible = False
        '
        'BtnQuickEarning
        '
        Me.BtnQuickEarning.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnQuickEarning.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnQuickEarning.ImageOptions.SvgImage = CType(resources.GetObject("BtnQuickEarning.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnQuickEarning.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnQuickEarning.Location = New System.Drawing.Point(1044, 2)
        Me.BtnQuickEarning.Name = "BtnQuickEarning"
        Me.BtnQuickEarning.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnQuickEarning.Size = New System.Drawing.Size(28, 33)
        Me.BtnQuickEarning.TabIndex = 0
        Me.BtnQuickEarning.TabStop = False
        Me.BtnQuickEarning.Text = "إضافة بند"
        Me.BtnQuickEarning.ToolTip = "إضافة بند"
        '
        'LblTitel
        '
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitel.Height = 34
        Me.LblTitel.Padding = New System.Windows.Forms.Padding(10, 6, 44, 0)
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Text = "كشف المرتبات"
        Me.LblTitel.TabIndex = 0
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.TabIndex = PayrollTextColumnMinWidth
        Me.ClassificationEditor.Visible = False
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        '
        'FrmPayrollRun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1078, 715)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.TrackedInputControlNames = "GridControlLines;GridControlComponents;RunNote"
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControlBottom)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.LblTitel)
        Me.Name = "FrmPayrollRun"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "كشف المرتبات"
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.RunNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PayrollGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PayrollMonth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PayrollYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PayrollYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControlBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControlBottom.ResumeLayout(False)
        CType(Me.SplitContainerControl1.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainerControl1.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.GroupControlLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlLines.ResumeLayout(False)
        CType(Me.GridControlLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControlComponents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlComponents.ResumeLayout(False)
        CType(Me.GridControlComponents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewComponents, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControlComponentActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControlComponentActions.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
