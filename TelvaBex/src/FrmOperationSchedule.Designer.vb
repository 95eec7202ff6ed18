<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOperationSchedule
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
        Me.components = New System.ComponentModel.Container()
        Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOperationSchedule))
        Dim TimeRuler1 As DevExpress.XtraScheduler.TimeRuler = New DevExpress.XtraScheduler.TimeRuler()
        Dim TimeRuler2 As DevExpress.XtraScheduler.TimeRuler = New DevExpress.XtraScheduler.TimeRuler()
        Me.ToolbarPanel = New DevExpress.XtraEditors.PanelControl()
        Me.ToolbarLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.PrevButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DateField = New DevExpress.XtraEditors.DateEdit()
        Me.NextButton = New DevExpress.XtraEditors.SimpleButton()
        Me.TodayButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DayButton = New DevExpress.XtraEditors.CheckButton()
        Me.WeekButton = New DevExpress.XtraEditors.CheckButton()
        Me.DoctorButton = New DevExpress.XtraEditors.CheckButton()
        Me.DoctorField = New DevExpress.XtraEditors.ButtonEdit()
        Me.NewButton = New DevExpress.XtraEditors.SimpleButton()
        Me.EditButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SchedulerControl1 = New DevExpress.XtraScheduler.SchedulerControl()
        Me.SchedulerStorage1 = New DevExpress.XtraScheduler.SchedulerDataStorage(Me.components)
        Me.EmptyState = New DevExpress.XtraEditors.LabelControl()
        Me.Footer = New DevExpress.XtraEditors.PanelControl()
        Me.FooterLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.Legend = New System.Windows.Forms.TableLayoutPanel()
        Me.LegendPlannedSwatch = New DevExpress.XtraEditors.LabelControl()
        Me.LegendPlanned = New DevExpress.XtraEditors.LabelControl()
        Me.LegendProgressSwatch = New DevExpress.XtraEditors.LabelControl()
        Me.LegendProgress = New DevExpress.XtraEditors.LabelControl()
        Me.LegendDoneSwatch = New DevExpress.XtraEditors.LabelControl()
        Me.LegendDone = New DevExpress.XtraEditors.LabelControl()
        Me.LegendCancelledSwatch = New DevExpress.XtraEditors.LabelControl()
        Me.LegendCancelled = New DevExpress.XtraEditors.LabelControl()
        Me.Guidance = New DevExpress.XtraEditors.LabelControl()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.MenuOpen = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuNewHere = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuStartOperation = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuDone = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuCancel = New DevExpress.XtraBars.BarButtonItem()
        Me.StatusMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.ToolbarPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolbarPanel.SuspendLayout()
        Me.ToolbarLayout.SuspendLayout()
        CType(Me.DateField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateField.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DoctorField.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SchedulerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SchedulerStorage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Footer.SuspendLayout()
        Me.FooterLayout.SuspendLayout()
        Me.Legend.SuspendLayout()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolbarPanel
        '
        Me.ToolbarPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ToolbarPanel.Controls.Add(Me.ToolbarLayout)
        Me.ToolbarPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolbarPanel.Name = "ToolbarPanel"
        Me.ToolbarPanel.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.ToolbarPanel.Size = New System.Drawing.Size(1180, 52)
        Me.ToolbarPanel.TabIndex = 0
        '
        'ToolbarLayout
        '
        Me.ToolbarLayout.ColumnCount = 13
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 16.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 148.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 132.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ToolbarLayout.Controls.Add(Me.PrevButton, 0, 0)
        Me.ToolbarLayout.Controls.Add(Me.DateField, 1, 0)
        Me.ToolbarLayout.Controls.Add(Me.NextButton, 2, 0)
        Me.ToolbarLayout.Controls.Add(Me.TodayButton, 3, 0)
        Me.ToolbarLayout.Controls.Add(Me.DayButton, 5, 0)
        Me.ToolbarLayout.Controls.Add(Me.WeekButton, 6, 0)
        Me.ToolbarLayout.Controls.Add(Me.DoctorButton, 7, 0)
        Me.ToolbarLayout.Controls.Add(Me.DoctorField, 8, 0)
        Me.ToolbarLayout.Controls.Add(Me.NewButton, 10, 0)
        Me.ToolbarLayout.Controls.Add(Me.EditButton, 11, 0)
        Me.ToolbarLayout.Controls.Add(Me.RefreshButton, 12, 0)
        Me.ToolbarLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolbarLayout.Name = "ToolbarLayout"
        Me.ToolbarLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ToolbarLayout.RowCount = 1
        Me.ToolbarLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ToolbarLayout.TabIndex = 0
        '
        'PrevButton
        '
        Me.PrevButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PrevButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.PrevButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("PrevSvg"), String))))
        Me.PrevButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.PrevButton.Margin = New System.Windows.Forms.Padding(2)
        Me.PrevButton.Name = "PrevButton"
        Me.PrevButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.PrevButton.Size = New System.Drawing.Size(40, 36)
        Me.PrevButton.TabIndex = 0
        Me.PrevButton.ToolTip = "اليوم أو الأسبوع السابق"
        '
        'DateField
        '
        Me.DateField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DateField.Margin = New System.Windows.Forms.Padding(2)
        Me.DateField.Name = "DateField"
        Me.DateField.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.DateField.Properties.Appearance.Options.UseFont = True
        Me.DateField.Properties.Appearance.Options.UseTextOptions = True
        Me.DateField.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DateField.Properties.AutoHeight = False
        Me.DateField.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateField.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateField.Properties.DisplayFormat.FormatString = "dddd  yyyy/MM/dd"
        Me.DateField.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateField.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DateField.Size = New System.Drawing.Size(196, 36)
        Me.DateField.TabIndex = 1
        Me.DateField.ToolTip = "تاريخ الجدول"
        '
        'NextButton
        '
        Me.NextButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.NextButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.NextButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("NextSvg"), String))))
        Me.NextButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.NextButton.Margin = New System.Windows.Forms.Padding(2)
        Me.NextButton.Name = "NextButton"
        Me.NextButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.NextButton.Size = New System.Drawing.Size(40, 36)
        Me.NextButton.TabIndex = 2
        Me.NextButton.ToolTip = "اليوم أو الأسبوع التالي"
        '
        'TodayButton
        '
        Me.TodayButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.TodayButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.TodayButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("TodaySvg"), String))))
        Me.TodayButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.TodayButton.Margin = New System.Windows.Forms.Padding(2)
        Me.TodayButton.Name = "TodayButton"
        Me.TodayButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.TodayButton.Size = New System.Drawing.Size(40, 36)
        Me.TodayButton.TabIndex = 3
        Me.TodayButton.ToolTip = "العودة إلى اليوم"
        '
        'DayButton
        '
        Me.DayButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DayButton.Checked = True
        Me.DayButton.GroupIndex = 1
        Me.DayButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.DayButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("DayViewSvg"), String))))
        Me.DayButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.DayButton.Margin = New System.Windows.Forms.Padding(2)
        Me.DayButton.Name = "DayButton"
        Me.DayButton.Size = New System.Drawing.Size(144, 36)
        Me.DayButton.TabIndex = 4
        Me.DayButton.Text = "اليوم حسب الغرف"
        Me.DayButton.ToolTip = "الغرف في الأعمدة والوقت في الصفوف"
        '
        'WeekButton
        '
        Me.WeekButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WeekButton.GroupIndex = 1
        Me.WeekButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.WeekButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("WeekViewSvg"), String))))
        Me.WeekButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.WeekButton.Margin = New System.Windows.Forms.Padding(2)
        Me.WeekButton.Name = "WeekButton"
        Me.WeekButton.Size = New System.Drawing.Size(108, 36)
        Me.WeekButton.TabIndex = 5
        Me.WeekButton.Text = "الأسبوع"
        Me.WeekButton.ToolTip = "أيام الأسبوع من السبت إلى الجمعة"
        '
        'DoctorButton
        '
        Me.DoctorButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DoctorButton.GroupIndex = 1
        Me.DoctorButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.DoctorButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("DoctorSvg"), String))))
        Me.DoctorButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.DoctorButton.Margin = New System.Windows.Forms.Padding(2)
        Me.DoctorButton.Name = "DoctorButton"
        Me.DoctorButton.Size = New System.Drawing.Size(128, 36)
        Me.DoctorButton.TabIndex = 6
        Me.DoctorButton.Text = "حسب الجراح"
        Me.DoctorButton.ToolTip = "كل جراح في عمود مستقل"
        '
        'DoctorField
        '
        Me.DoctorField.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DoctorField.Margin = New System.Windows.Forms.Padding(2)
        Me.DoctorField.Name = "DoctorField"
        Me.DoctorField.Properties.Appearance.Options.UseTextOptions = True
        Me.DoctorField.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DoctorField.Properties.AutoHeight = False
        Me.DoctorField.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.DoctorField.Properties.NullValuePrompt = "كل الجراحين"
        Me.DoctorField.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DoctorField.Size = New System.Drawing.Size(206, 36)
        Me.DoctorField.TabIndex = 7
        Me.DoctorField.ToolTip = "عرض حجوزات جراح واحد خلال الأسبوع"
        '
        'NewButton
        '
        Me.NewButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.NewButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.NewButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("AddSvg"), String))))
        Me.NewButton.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.NewButton.Margin = New System.Windows.Forms.Padding(2)
        Me.NewButton.Name = "NewButton"
        Me.NewButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.NewButton.Size = New System.Drawing.Size(40, 36)
        Me.NewButton.TabIndex = 8
        Me.NewButton.ToolTip = "حجز جديد"
        '
        'EditButton
        '
        Me.EditButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.EditButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.EditButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("EditSvg"), String))))
        Me.EditButton.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.EditButton.Margin = New System.Windows.Forms.Padding(2)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.EditButton.Size = New System.Drawing.Size(40, 36)
        Me.EditButton.TabIndex = 9
        Me.EditButton.ToolTip = "فتح الحجز المحدد"
        '
        'RefreshButton
        '
        Me.RefreshButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.RefreshButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.RefreshButton.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("RefreshSvg"), String))))
        Me.RefreshButton.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.RefreshButton.Margin = New System.Windows.Forms.Padding(2)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.RefreshButton.Size = New System.Drawing.Size(40, 36)
        Me.RefreshButton.TabIndex = 10
        Me.RefreshButton.ToolTip = "تحديث الجدول"
        '
        'SchedulerControl1
        '
        Me.SchedulerControl1.ActiveViewType = DevExpress.XtraScheduler.SchedulerViewType.Day
        Me.SchedulerControl1.DataStorage = Me.SchedulerStorage1
        Me.SchedulerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SchedulerControl1.GroupType = DevExpress.XtraScheduler.SchedulerGroupType.Resource
        Me.SchedulerControl1.Name = "SchedulerControl1"
        Me.SchedulerControl1.OptionsBehavior.SelectOnRightClick = True
        Me.SchedulerControl1.OptionsBehavior.ShowRemindersForm = False
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentCopy = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentCreate = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentDelete = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentDrag = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentDragBetweenResources = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentEdit = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentMultiSelect = False
        Me.SchedulerControl1.OptionsCustomization.AllowAppointmentResize = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.OptionsCustomization.AllowDisplayAppointmentDependencyForm = DevExpress.XtraScheduler.AllowDisplayAppointmentDependencyForm.Never
        Me.SchedulerControl1.OptionsCustomization.AllowDisplayAppointmentFlyout = False
        Me.SchedulerControl1.OptionsCustomization.AllowDisplayAppointmentForm = DevExpress.XtraScheduler.AllowDisplayAppointmentForm.Never
        Me.SchedulerControl1.OptionsCustomization.AllowInplaceEditor = DevExpress.XtraScheduler.UsedAppointmentType.None
        Me.SchedulerControl1.DateNavigationBar.Visible = False
        Me.SchedulerControl1.OptionsView.EnableAnimation = False
        Me.SchedulerControl1.OptionsView.FirstDayOfWeek = DevExpress.XtraScheduler.FirstDayOfWeek.Saturday
        Me.SchedulerControl1.OptionsView.ResourceHeaders.Height = 36
        Me.SchedulerControl1.ResourceNavigator.Visibility = DevExpress.XtraScheduler.ResourceNavigatorVisibility.Always
        Me.SchedulerControl1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SchedulerControl1.Size = New System.Drawing.Size(1180, 623)
        Me.SchedulerControl1.TabIndex = 1
        Me.SchedulerControl1.Views.AgendaView.Enabled = False
        Me.SchedulerControl1.Views.DayView.AppointmentDisplayOptions.StatusDisplayType = DevExpress.XtraScheduler.AppointmentStatusDisplayType.Never
        Me.SchedulerControl1.Views.DayView.NavigationButtonVisibility = DevExpress.XtraScheduler.NavigationButtonVisibility.Never
        Me.SchedulerControl1.Views.DayView.ShowAllDayArea = False
        Me.SchedulerControl1.Views.DayView.ShowDayHeaders = False
        Me.SchedulerControl1.Views.DayView.ShowMoreButtons = True
        Me.SchedulerControl1.Views.DayView.TimeRulers.Add(TimeRuler1)
        Me.SchedulerControl1.Views.DayView.TimeScale = System.TimeSpan.Parse("00:30:00")
        Me.SchedulerControl1.Views.DayView.TopRowTime = System.TimeSpan.Parse("07:00:00")
        Me.SchedulerControl1.Views.DayView.WorkTime = New DevExpress.XtraScheduler.TimeOfDayInterval(System.TimeSpan.Parse("06:00:00"), System.TimeSpan.Parse("22:00:00"))
        Me.SchedulerControl1.Views.FullWeekView.AppointmentDisplayOptions.StatusDisplayType = DevExpress.XtraScheduler.AppointmentStatusDisplayType.Never
        Me.SchedulerControl1.Views.FullWeekView.Enabled = True
        Me.SchedulerControl1.Views.FullWeekView.NavigationButtonVisibility = DevExpress.XtraScheduler.NavigationButtonVisibility.Never
        Me.SchedulerControl1.Views.FullWeekView.ShowAllDayArea = False
        Me.SchedulerControl1.Views.FullWeekView.TimeRulers.Add(TimeRuler2)
        Me.SchedulerControl1.Views.FullWeekView.TimeScale = System.TimeSpan.Parse("01:00:00")
        Me.SchedulerControl1.Views.FullWeekView.TopRowTime = System.TimeSpan.Parse("07:00:00")
        Me.SchedulerControl1.Views.FullWeekView.WorkTime = New DevExpress.XtraScheduler.TimeOfDayInterval(System.TimeSpan.Parse("06:00:00"), System.TimeSpan.Parse("22:00:00"))
        Me.SchedulerControl1.Views.GanttView.Enabled = False
        Me.SchedulerControl1.Views.MonthView.Enabled = False
        Me.SchedulerControl1.Views.TimelineView.Enabled = False
        Me.SchedulerControl1.Views.WeekView.Enabled = False
        Me.SchedulerControl1.Views.WorkWeekView.Enabled = False
        Me.SchedulerControl1.Views.YearView.Enabled = False
        '
        'SchedulerStorage1
        '
        Me.SchedulerStorage1.AppointmentDependencies.AutoReload = False
        Me.SchedulerStorage1.Appointments.CustomFieldMappings.Add(New DevExpress.XtraScheduler.AppointmentCustomFieldMapping("IDNumber", "IDNumber", DevExpress.XtraScheduler.FieldValueType.[Integer]))
        Me.SchedulerStorage1.Appointments.Labels.Clear()
        Me.SchedulerStorage1.Appointments.Labels.Add(Me.SchedulerStorage1.Appointments.Labels.CreateNewLabel(1, "مجدولة", "مجدولة", System.Drawing.Color.FromArgb(CType(CType(206, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(245, Byte), Integer))))
        Me.SchedulerStorage1.Appointments.Labels.Add(Me.SchedulerStorage1.Appointments.Labels.CreateNewLabel(2, "جارٍ التنفيذ", "جارٍ التنفيذ", System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(196, Byte), Integer))))
        Me.SchedulerStorage1.Appointments.Labels.Add(Me.SchedulerStorage1.Appointments.Labels.CreateNewLabel(3, "مكتملة", "مكتملة", System.Drawing.Color.FromArgb(CType(CType(203, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(214, Byte), Integer))))
        Me.SchedulerStorage1.Appointments.Labels.Add(Me.SchedulerStorage1.Appointments.Labels.CreateNewLabel(4, "ملغاة", "ملغاة", System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(232, Byte), Integer))))
        '
        'EmptyState
        '
        Me.EmptyState.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.EmptyState.Appearance.Options.UseFont = True
        Me.EmptyState.Appearance.Options.UseTextOptions = True
        Me.EmptyState.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmptyState.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmptyState.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.EmptyState.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.EmptyState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EmptyState.ImageAlignToText = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.EmptyState.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("EmptySvg"), String))))
        Me.EmptyState.ImageOptions.SvgImageSize = New System.Drawing.Size(64, 64)
        Me.EmptyState.Name = "EmptyState"
        Me.EmptyState.TabIndex = 2
        Me.EmptyState.Text = "لا توجد غرف عمليات معرّفة." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "تُعرَّف الغرف من شاشة «الحجرات والإيواء» ثم تظهر هنا تلقائيًا."
        Me.EmptyState.Visible = False
        '
        'Footer
        '
        Me.Footer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Footer.Controls.Add(Me.FooterLayout)
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Name = "Footer"
        Me.Footer.Size = New System.Drawing.Size(1180, 45)
        Me.Footer.TabIndex = 3
        '
        'FooterLayout
        '
        Me.FooterLayout.ColumnCount = 2
        Me.FooterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 500.0!))
        Me.FooterLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FooterLayout.Controls.Add(Me.Legend, 0, 0)
        Me.FooterLayout.Controls.Add(Me.Guidance, 1, 0)
        Me.FooterLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterLayout.Name = "FooterLayout"
        Me.FooterLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.FooterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FooterLayout.RowCount = 1
        Me.FooterLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FooterLayout.TabIndex = 0
        '
        'Legend
        '
        Me.Legend.ColumnCount = 8
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.Legend.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.Legend.Controls.Add(Me.LegendPlannedSwatch, 0, 0)
        Me.Legend.Controls.Add(Me.LegendPlanned, 1, 0)
        Me.Legend.Controls.Add(Me.LegendProgressSwatch, 2, 0)
        Me.Legend.Controls.Add(Me.LegendProgress, 3, 0)
        Me.Legend.Controls.Add(Me.LegendDoneSwatch, 4, 0)
        Me.Legend.Controls.Add(Me.LegendDone, 5, 0)
        Me.Legend.Controls.Add(Me.LegendCancelledSwatch, 6, 0)
        Me.Legend.Controls.Add(Me.LegendCancelled, 7, 0)
        Me.Legend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Legend.Margin = New System.Windows.Forms.Padding(0)
        Me.Legend.Name = "Legend"
        Me.Legend.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Legend.RowCount = 1
        Me.Legend.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Legend.TabIndex = 0
        '
        'LegendPlannedSwatch
        '
        Me.LegendPlannedSwatch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LegendPlannedSwatch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendPlannedSwatch.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.LegendPlannedSwatch.Margin = New System.Windows.Forms.Padding(0)
        Me.LegendPlannedSwatch.Name = "LegendPlannedSwatch"
        Me.LegendPlannedSwatch.Size = New System.Drawing.Size(16, 16)
        Me.LegendPlannedSwatch.Text = ""
        '
        'LegendProgressSwatch
        '
        Me.LegendProgressSwatch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LegendProgressSwatch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendProgressSwatch.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.LegendProgressSwatch.Margin = New System.Windows.Forms.Padding(0)
        Me.LegendProgressSwatch.Name = "LegendProgressSwatch"
        Me.LegendProgressSwatch.Size = New System.Drawing.Size(16, 16)
        Me.LegendProgressSwatch.Text = ""
        '
        'LegendDoneSwatch
        '
        Me.LegendDoneSwatch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LegendDoneSwatch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendDoneSwatch.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.LegendDoneSwatch.Margin = New System.Windows.Forms.Padding(0)
        Me.LegendDoneSwatch.Name = "LegendDoneSwatch"
        Me.LegendDoneSwatch.Size = New System.Drawing.Size(16, 16)
        Me.LegendDoneSwatch.Text = ""
        '
        'LegendCancelledSwatch
        '
        Me.LegendCancelledSwatch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LegendCancelledSwatch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendCancelledSwatch.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.LegendCancelledSwatch.Margin = New System.Windows.Forms.Padding(0)
        Me.LegendCancelledSwatch.Name = "LegendCancelledSwatch"
        Me.LegendCancelledSwatch.Size = New System.Drawing.Size(16, 16)
        Me.LegendCancelledSwatch.Text = ""
        '
        'LegendPlanned
        '
        Me.LegendPlanned.Appearance.Options.UseTextOptions = True
        Me.LegendPlanned.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LegendPlanned.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LegendPlanned.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendPlanned.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LegendPlanned.Name = "LegendPlanned"
        Me.LegendPlanned.Text = "مجدولة"
        '
        'LegendProgress
        '
        Me.LegendProgress.Appearance.Options.UseTextOptions = True
        Me.LegendProgress.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LegendProgress.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LegendProgress.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LegendProgress.Name = "LegendProgress"
        Me.LegendProgress.Text = "جارٍ التنفيذ"
        '
        'LegendDone
        '
        Me.LegendDone.Appearance.Options.UseTextOptions = True
        Me.LegendDone.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LegendDone.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LegendDone.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendDone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LegendDone.Name = "LegendDone"
        Me.LegendDone.Text = "مكتملة"
        '
        'LegendCancelled
        '
        Me.LegendCancelled.Appearance.Options.UseTextOptions = True
        Me.LegendCancelled.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LegendCancelled.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LegendCancelled.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LegendCancelled.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LegendCancelled.Name = "LegendCancelled"
        Me.LegendCancelled.Text = "ملغاة"
        '
        'Guidance
        '
        Me.Guidance.Appearance.Options.UseTextOptions = True
        Me.Guidance.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.Guidance.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.Guidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Guidance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.Guidance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Guidance.Name = "Guidance"
        Me.Guidance.TabIndex = 1
        Me.Guidance.Text = "انقر مرتين على الحجز لفتحه."
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MenuOpen, Me.MenuNewHere, Me.MenuStartOperation, Me.MenuDone, Me.MenuCancel})
        Me.BarManager1.MaxItemId = 5
        Me.BarManager1.RightToLeft = DevExpress.Utils.DefaultBoolean.[True]
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Manager = Me.BarManager1
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Manager = Me.BarManager1
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Manager = Me.BarManager1
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Manager = Me.BarManager1
        '
        'MenuOpen
        '
        Me.MenuOpen.Caption = "فتح الحجز"
        Me.MenuOpen.Id = 0
        Me.MenuOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("EditSvg"), String))))
        Me.MenuOpen.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.MenuOpen.Name = "MenuOpen"
        '
        'MenuNewHere
        '
        Me.MenuNewHere.Caption = "حجز جديد في هذا الوقت"
        Me.MenuNewHere.Id = 1
        Me.MenuNewHere.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("AddSvg"), String))))
        Me.MenuNewHere.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.MenuNewHere.Name = "MenuNewHere"
        '
        'MenuStartOperation
        '
        Me.MenuStartOperation.Caption = "بدء العملية"
        Me.MenuStartOperation.Id = 2
        Me.MenuStartOperation.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("StartSvg"), String))))
        Me.MenuStartOperation.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.MenuStartOperation.Name = "MenuStartOperation"
        '
        'MenuDone
        '
        Me.MenuDone.Caption = "انتهت العملية"
        Me.MenuDone.Id = 3
        Me.MenuDone.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("DoneSvg"), String))))
        Me.MenuDone.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.MenuDone.Name = "MenuDone"
        '
        'MenuCancel
        '
        Me.MenuCancel.Caption = "إلغاء الحجز"
        Me.MenuCancel.Id = 4
        Me.MenuCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CType(Resources.GetObject("CancelOpSvg"), String))))
        Me.MenuCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.MenuCancel.Name = "MenuCancel"
        '
        'StatusMenu
        '
        Me.StatusMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MenuOpen), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuNewHere), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuStartOperation, True), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuDone), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCancel, True)})
        Me.StatusMenu.Manager = Me.BarManager1
        Me.StatusMenu.Name = "StatusMenu"
        '
        'FrmOperationSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 720)
        Me.Controls.Add(Me.SchedulerControl1)
        Me.Controls.Add(Me.EmptyState)
        Me.Controls.Add(Me.Footer)
        Me.Controls.Add(Me.ToolbarPanel)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1000, 600)
        Me.Name = "FrmOperationSchedule"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "جدول العمليات"
        CType(Me.ToolbarPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolbarPanel.ResumeLayout(False)
        Me.ToolbarLayout.ResumeLayout(False)
        CType(Me.DateField.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DoctorField.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SchedulerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SchedulerStorage1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Legend.ResumeLayout(False)
        Me.FooterLayout.ResumeLayout(False)
        CType(Me.Footer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Footer.ResumeLayout(False)
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusMenu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolbarPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ToolbarLayout As TableLayoutPanel
    Friend WithEvents PrevButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DateField As DevExpress.XtraEditors.DateEdit
    Friend WithEvents NextButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TodayButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DayButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents WeekButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DoctorButton As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DoctorField As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents NewButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SchedulerControl1 As DevExpress.XtraScheduler.SchedulerControl
    Friend WithEvents SchedulerStorage1 As DevExpress.XtraScheduler.SchedulerDataStorage
    Friend WithEvents EmptyState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Footer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents FooterLayout As TableLayoutPanel
    Friend WithEvents Legend As TableLayoutPanel
    Friend WithEvents LegendPlannedSwatch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendPlanned As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendProgressSwatch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendProgress As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendDoneSwatch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendDone As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendCancelledSwatch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LegendCancelled As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Guidance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents MenuOpen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuNewHere As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuStartOperation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuDone As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuCancel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents StatusMenu As DevExpress.XtraBars.PopupMenu
End Class
