Imports DevExpress.XtraTab

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmVelratoReligiousLibrary
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            DetachLibraryRuntime()
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVelratoReligiousLibrary))
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.pnlHeaderText = New DevExpress.XtraEditors.PanelControl()
        Me.lblFormSubtitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblFormTitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblPackageStatus = New DevExpress.XtraEditors.LabelControl()
        Me.btnHeaderIcon = New DevExpress.XtraEditors.SimpleButton()
        Me.tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.tabPrayer = New DevExpress.XtraTab.XtraTabPage()
        Me.lblTimetableCaption = New DevExpress.XtraEditors.LabelControl()
        Me.gridTimetable = New DevExpress.XtraGrid.GridControl()
        Me.viewTimetable = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colPrayer = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrayerTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.tabLibrary = New DevExpress.XtraTab.XtraTabPage()
        Me.pnlContentDetails = New DevExpress.XtraEditors.PanelControl()
        Me.txtContent = New DevExpress.XtraEditors.MemoEdit()
        Me.lblReference = New DevExpress.XtraEditors.LabelControl()
        Me.lblSource = New DevExpress.XtraEditors.LabelControl()
        Me.lstContent = New DevExpress.XtraEditors.ListBoxControl()
        Me.tabSettings = New DevExpress.XtraTab.XtraTabPage()
        Me.settingsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.grpCompany = New DevExpress.XtraEditors.GroupControl()
        Me.companyLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.companyCityLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbCompanyCity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblCompanyCity = New DevExpress.XtraEditors.LabelControl()
        Me.lblCompanyExplanation = New DevExpress.XtraEditors.LabelControl()
        Me.chkCompanyPanel = New DevExpress.XtraEditors.CheckEdit()
        Me.chkCompanyPrayer = New DevExpress.XtraEditors.CheckEdit()
        Me.chkCompanyContent = New DevExpress.XtraEditors.CheckEdit()
        Me.chkCompanyOccasion = New DevExpress.XtraEditors.CheckEdit()
        Me.chkCompanySound = New DevExpress.XtraEditors.CheckEdit()
        Me.grpDevice = New DevExpress.XtraEditors.GroupControl()
        Me.deviceLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.deviceCityLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbDeviceCity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblDeviceCity = New DevExpress.XtraEditors.LabelControl()
        Me.lblDeviceExplanation = New DevExpress.XtraEditors.LabelControl()
        Me.chkMutePrayer = New DevExpress.XtraEditors.CheckEdit()
        Me.chkMuteContent = New DevExpress.XtraEditors.CheckEdit()
        Me.chkMuteOccasion = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDeviceSound = New DevExpress.XtraEditors.CheckEdit()
        Me.pnlSettingsFooter = New DevExpress.XtraEditors.PanelControl()
        Me.lblPermission = New DevExpress.XtraEditors.LabelControl()
        Me.btnRefreshPackage = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPermissionLock = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderText.SuspendLayout()
        CType(Me.tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabs.SuspendLayout()
        Me.tabLibrary.SuspendLayout()
        CType(Me.pnlContentDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContentDetails.SuspendLayout()
        CType(Me.txtContent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSettings.SuspendLayout()
        Me.settingsLayout.SuspendLayout()
        CType(Me.grpCompany, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpCompany.SuspendLayout()
        Me.companyLayout.SuspendLayout()
        Me.companyCityLayout.SuspendLayout()
        CType(Me.cmbCompanyCity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompanyPanel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompanyPrayer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompanyContent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompanyOccasion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompanySound.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpDevice.SuspendLayout()
        Me.deviceLayout.SuspendLayout()
        Me.deviceCityLayout.SuspendLayout()
        CType(Me.cmbDeviceCity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMutePrayer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMuteContent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMuteOccasion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDeviceSound.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlSettingsFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSettingsFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.pnlHeaderText)
        Me.pnlHeader.Controls.Add(Me.lblPackageStatus)
        Me.pnlHeader.Controls.Add(Me.btnHeaderIcon)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(16, 9, 16, 9)
        Me.pnlHeader.Size = New System.Drawing.Size(900, 76)
        Me.pnlHeader.TabIndex = 0
        '
        'pnlHeaderText
        '
        Me.pnlHeaderText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeaderText.Controls.Add(Me.lblFormSubtitle)
        Me.pnlHeaderText.Controls.Add(Me.lblFormTitle)
        Me.pnlHeaderText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlHeaderText.Location = New System.Drawing.Point(72, 9)
        Me.pnlHeaderText.Name = "pnlHeaderText"
        Me.pnlHeaderText.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.pnlHeaderText.Size = New System.Drawing.Size(514, 58)
        Me.pnlHeaderText.TabIndex = 1
        '
        'lblFormSubtitle
        '
        Me.lblFormSubtitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblFormSubtitle.Appearance.Options.UseFont = True
        Me.lblFormSubtitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblFormSubtitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFormSubtitle.Location = New System.Drawing.Point(8, 31)
        Me.lblFormSubtitle.Name = "lblFormSubtitle"
        Me.lblFormSubtitle.Size = New System.Drawing.Size(498, 27)
        Me.lblFormSubtitle.TabIndex = 1
        Me.lblFormSubtitle.Text = "مواقيت الصلاة والمكتبة الدينية وإعدادات الشركة والجهاز"
        '
        'lblFormTitle
        '
        Me.lblFormTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Bold)
        Me.lblFormTitle.Appearance.Options.UseFont = True
        Me.lblFormTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblFormTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblFormTitle.Location = New System.Drawing.Point(8, 0)
        Me.lblFormTitle.Name = "lblFormTitle"
        Me.lblFormTitle.Size = New System.Drawing.Size(498, 31)
        Me.lblFormTitle.TabIndex = 0
        Me.lblFormTitle.Text = "مواقيت الصلاة والمكتبة الدينية"
        '
        'lblPackageStatus
        '
        Me.lblPackageStatus.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Bold)
        Me.lblPackageStatus.Appearance.Options.UseFont = True
        Me.lblPackageStatus.Appearance.Options.UseTextOptions = True
        Me.lblPackageStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblPackageStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPackageStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblPackageStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblPackageStatus.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblPackageStatus.Location = New System.Drawing.Point(586, 9)
        Me.lblPackageStatus.Name = "lblPackageStatus"
        Me.lblPackageStatus.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblPackageStatus.Size = New System.Drawing.Size(298, 58)
        Me.lblPackageStatus.TabIndex = 2
        Me.lblPackageStatus.Text = "جاري تحميل البيانات..."
        '
        'btnHeaderIcon
        '
        Me.btnHeaderIcon.AllowFocus = False
        Me.btnHeaderIcon.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnHeaderIcon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.btnHeaderIcon.ImageOptions.SvgImage = CType(resources.GetObject("btnHeaderIcon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnHeaderIcon.ImageOptions.SvgImageSize = New System.Drawing.Size(38, 38)
        Me.btnHeaderIcon.Location = New System.Drawing.Point(16, 9)
        Me.btnHeaderIcon.Name = "btnHeaderIcon"
        Me.btnHeaderIcon.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnHeaderIcon.Size = New System.Drawing.Size(56, 58)
        Me.btnHeaderIcon.TabIndex = 0
        Me.btnHeaderIcon.TabStop = False
        Me.btnHeaderIcon.ToolTip = "المواقيت والمحتوى الديني"
        '
        'tabs
        '
        Me.tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabs.Location = New System.Drawing.Point(0, 76)
        Me.tabs.Name = "tabs"
        Me.tabs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabs.SelectedTabPage = Me.tabLibrary
        Me.tabs.Size = New System.Drawing.Size(900, 569)
        Me.tabs.TabIndex = 1
        Me.tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.tabPrayer, Me.tabLibrary, Me.tabSettings})
        CType(Me.gridTimetable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.viewTimetable, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'tabPrayer
        '
        Me.tabPrayer.Name = "tabPrayer"
        Me.tabPrayer.Text = "مواقيت اليوم"
        Me.tabPrayer.Padding = New System.Windows.Forms.Padding(12)
        Me.tabPrayer.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("TimetableSvg")))))
        Me.tabPrayer.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.tabPrayer.Controls.Add(Me.gridTimetable)
        Me.tabPrayer.Controls.Add(Me.lblTimetableCaption)
        Me.ConfigureDetailLabel(Me.lblTimetableCaption, "مواقيت اليوم")
        Me.lblTimetableCaption.Name = "lblTimetableCaption"
        Me.lblTimetableCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTimetableCaption.Height = 36
        Me.lblTimetableCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblTimetableCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblTimetableCaption.Appearance.Options.UseTextOptions = True
        '
        'gridTimetable
        '
        Me.gridTimetable.Name = "gridTimetable"
        Me.gridTimetable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTimetable.MainView = Me.viewTimetable
        Me.gridTimetable.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.viewTimetable})
        '
        'viewTimetable
        '
        Me.viewTimetable.Name = "viewTimetable"
        Me.viewTimetable.GridControl = Me.gridTimetable
        Me.viewTimetable.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colPrayer, Me.colPrayerTime})
        Me.viewTimetable.OptionsBehavior.Editable = False
        Me.viewTimetable.OptionsBehavior.ReadOnly = True
        Me.viewTimetable.OptionsView.ShowGroupPanel = False
        Me.viewTimetable.OptionsView.ShowIndicator = False
        Me.viewTimetable.OptionsView.ColumnAutoWidth = True
        Me.viewTimetable.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.viewTimetable.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.viewTimetable.OptionsSelection.EnableAppearanceHideSelection = False
        Me.viewTimetable.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.viewTimetable.RowHeight = 40
        Me.viewTimetable.ColumnPanelRowHeight = 32
        For Each timetableAppearance As DevExpress.Utils.AppearanceObject In {Me.viewTimetable.Appearance.Row, Me.viewTimetable.Appearance.HeaderPanel}
            timetableAppearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
            timetableAppearance.Options.UseFont = True
            timetableAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            timetableAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            timetableAppearance.Options.UseTextOptions = True
        Next
        '
        'colPrayer
        '
        Me.colPrayer.Name = "colPrayer"
        Me.colPrayer.FieldName = "PrayerCaption"
        Me.colPrayer.Caption = "الصلاة"
        Me.colPrayer.AppearanceCell.Options.UseTextOptions = True
        Me.colPrayer.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrayer.AppearanceHeader.Options.UseTextOptions = True
        Me.colPrayer.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrayer.Visible = True
        Me.colPrayer.VisibleIndex = 0
        Me.colPrayer.OptionsColumn.AllowEdit = False
        Me.colPrayer.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        '
        'colPrayerTime
        '
        Me.colPrayerTime.Name = "colPrayerTime"
        Me.colPrayerTime.FieldName = "PrayerTime"
        Me.colPrayerTime.Caption = "الموعد"
        Me.colPrayerTime.AppearanceCell.Options.UseTextOptions = True
        Me.colPrayerTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrayerTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colPrayerTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrayerTime.Visible = True
        Me.colPrayerTime.VisibleIndex = 1
        Me.colPrayerTime.OptionsColumn.AllowEdit = False
        Me.colPrayerTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        CType(Me.viewTimetable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridTimetable, System.ComponentModel.ISupportInitialize).EndInit()
        '
        'tabLibrary
        '
        Me.tabLibrary.Controls.Add(Me.pnlContentDetails)
        Me.tabLibrary.Controls.Add(Me.lstContent)
        Me.tabLibrary.ImageOptions.SvgImage = CType(resources.GetObject("tabLibrary.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.tabLibrary.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.tabLibrary.Name = "tabLibrary"
        Me.tabLibrary.Padding = New System.Windows.Forms.Padding(12)
        Me.tabLibrary.Size = New System.Drawing.Size(898, 531)
        Me.tabLibrary.Text = "الأذكار والأدعية"
        '
        'pnlContentDetails
        '
        Me.pnlContentDetails.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlContentDetails.Controls.Add(Me.txtContent)
        Me.pnlContentDetails.Controls.Add(Me.lblReference)
        Me.pnlContentDetails.Controls.Add(Me.lblSource)
        Me.pnlContentDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContentDetails.Location = New System.Drawing.Point(12, 12)
        Me.pnlContentDetails.Name = "pnlContentDetails"
        Me.pnlContentDetails.Padding = New System.Windows.Forms.Padding(12)
        Me.pnlContentDetails.Size = New System.Drawing.Size(606, 507)
        Me.pnlContentDetails.TabIndex = 1
        '
        'txtContent
        '
        Me.txtContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtContent.Location = New System.Drawing.Point(12, 12)
        Me.txtContent.Name = "txtContent"
        Me.txtContent.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 13.0!)
        Me.txtContent.Properties.Appearance.Options.UseFont = True
        Me.txtContent.Properties.Appearance.Options.UseTextOptions = True
        Me.txtContent.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.txtContent.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.txtContent.Properties.ReadOnly = True
        Me.txtContent.Size = New System.Drawing.Size(582, 433)
        Me.txtContent.TabIndex = 0
        '
        'lblReference
        '
        Me.ConfigureDetailLabel(Me.lblReference, "المرجع: —")
        Me.lblReference.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblReference.Size = New System.Drawing.Size(582, 25)
        '
        'lblSource
        '
        Me.ConfigureDetailLabel(Me.lblSource, String.Empty)
        Me.lblSource.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblSource.Size = New System.Drawing.Size(582, 25)
        Me.lblSource.Visible = False
        '
        'lstContent
        '
        Me.lstContent.Dock = System.Windows.Forms.DockStyle.Right
        Me.lstContent.Location = New System.Drawing.Point(618, 12)
        Me.lstContent.Name = "lstContent"
        Me.lstContent.Size = New System.Drawing.Size(268, 507)
        Me.lstContent.TabIndex = 0
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.settingsLayout)
        Me.tabSettings.ImageOptions.SvgImage = CType(resources.GetObject("tabSettings.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.tabSettings.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(14)
        Me.tabSettings.Size = New System.Drawing.Size(898, 531)
        Me.tabSettings.Text = "الإعدادات"
        '
        'settingsLayout
        '
        Me.settingsLayout.ColumnCount = 1
        Me.settingsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.settingsLayout.Controls.Add(Me.grpCompany, 0, 0)
        Me.settingsLayout.Controls.Add(Me.grpDevice, 0, 1)
        Me.settingsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.settingsLayout.Location = New System.Drawing.Point(14, 14)
        Me.settingsLayout.Name = "settingsLayout"
        Me.settingsLayout.RowCount = 2
        Me.settingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.settingsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.settingsLayout.Size = New System.Drawing.Size(870, 503)
        Me.settingsLayout.TabIndex = 0
        '
        'grpCompany
        '
        Me.grpCompany.Controls.Add(Me.companyLayout)
        Me.grpCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCompany.Location = New System.Drawing.Point(3, 3)
        Me.grpCompany.Name = "grpCompany"
        Me.grpCompany.Padding = New System.Windows.Forms.Padding(10)
        Me.grpCompany.Size = New System.Drawing.Size(864, 245)
        Me.grpCompany.TabIndex = 0
        Me.grpCompany.Text = "إعدادات الشركة"
        '
        'companyLayout
        '
        Me.companyLayout.ColumnCount = 2
        Me.companyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.companyLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.companyLayout.Controls.Add(Me.companyCityLayout, 0, 0)
        Me.companyLayout.Controls.Add(Me.lblCompanyExplanation, 0, 1)
        Me.companyLayout.Controls.Add(Me.chkCompanyPanel, 0, 2)
        Me.companyLayout.Controls.Add(Me.chkCompanyPrayer, 1, 2)
        Me.companyLayout.Controls.Add(Me.chkCompanyContent, 0, 3)
        Me.companyLayout.Controls.Add(Me.chkCompanyOccasion, 1, 3)
        Me.companyLayout.Controls.Add(Me.chkCompanySound, 0, 4)
        Me.companyLayout.SetColumnSpan(Me.companyCityLayout, 2)
        Me.companyLayout.SetColumnSpan(Me.lblCompanyExplanation, 2)
        Me.companyLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.companyLayout.Location = New System.Drawing.Point(12, 35)
        Me.companyLayout.Name = "companyLayout"
        Me.companyLayout.RowCount = 5
        Me.companyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.companyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.companyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.companyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.companyLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.companyLayout.Size = New System.Drawing.Size(840, 198)
        Me.companyLayout.TabIndex = 0
        '
        'companyCityLayout
        '
        Me.ConfigureCityLayout(Me.companyCityLayout, Me.cmbCompanyCity, Me.lblCompanyCity, "مدينة الشركة :")
        Me.companyCityLayout.Visible = False
        '
        'lblCompanyExplanation
        '
        Me.ConfigureExplanationLabel(Me.lblCompanyExplanation, "هذه الإعدادات تضبط فئات التنبيه المتاحة لجميع أجهزة الشركة؛ المدينة تُحدد لكل جهاز.")
        '
        'chkCompanyPanel
        '
        Me.ConfigureCheck(Me.chkCompanyPanel, "إظهار اللوحة")
        '
        'chkCompanyPrayer
        '
        Me.ConfigureCheck(Me.chkCompanyPrayer, "تنبيهات الصلاة")
        '
        'chkCompanyContent
        '
        Me.ConfigureCheck(Me.chkCompanyContent, "تنبيهات المحتوى اليومي")
        '
        'chkCompanyOccasion
        '
        Me.ConfigureCheck(Me.chkCompanyOccasion, "تنبيهات المناسبات")
        '
        'chkCompanySound
        '
        Me.ConfigureCheck(Me.chkCompanySound, "السماح بالصوت")
        '
        'grpDevice
        '
        Me.grpDevice.Controls.Add(Me.deviceLayout)
        Me.grpDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDevice.Location = New System.Drawing.Point(3, 254)
        Me.grpDevice.Name = "grpDevice"
        Me.grpDevice.Padding = New System.Windows.Forms.Padding(10)
        Me.grpDevice.Size = New System.Drawing.Size(864, 246)
        Me.grpDevice.TabIndex = 1
        Me.grpDevice.Text = "إعدادات هذا الجهاز"
        '
        'deviceLayout
        '
        Me.deviceLayout.ColumnCount = 2
        Me.deviceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.deviceLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.deviceLayout.Controls.Add(Me.deviceCityLayout, 0, 0)
        Me.deviceLayout.Controls.Add(Me.lblDeviceExplanation, 0, 1)
        Me.deviceLayout.Controls.Add(Me.chkMutePrayer, 0, 2)
        Me.deviceLayout.Controls.Add(Me.chkMuteContent, 1, 2)
        Me.deviceLayout.Controls.Add(Me.chkMuteOccasion, 0, 3)
        Me.deviceLayout.Controls.Add(Me.chkDeviceSound, 1, 3)
        Me.deviceLayout.SetColumnSpan(Me.deviceCityLayout, 2)
        Me.deviceLayout.SetColumnSpan(Me.lblDeviceExplanation, 2)
        Me.deviceLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.deviceLayout.Location = New System.Drawing.Point(12, 35)
        Me.deviceLayout.Name = "deviceLayout"
        Me.deviceLayout.RowCount = 4
        Me.deviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.deviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.deviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.deviceLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.deviceLayout.Size = New System.Drawing.Size(840, 199)
        Me.deviceLayout.TabIndex = 0
        '
        'deviceCityLayout
        '
        Me.ConfigureCityLayout(Me.deviceCityLayout, Me.cmbDeviceCity, Me.lblDeviceCity, "مدينة هذا الجهاز :")
        '
        'lblDeviceExplanation
        '
        Me.ConfigureExplanationLabel(Me.lblDeviceExplanation, "اختر مدينة مواقيت الصلاة الخاصة بهذا الجهاز.")
        '
        'chkMutePrayer
        '
        Me.ConfigureCheck(Me.chkMutePrayer, "كتم تنبيهات الصلاة")
        '
        'chkMuteContent
        '
        Me.ConfigureCheck(Me.chkMuteContent, "كتم المحتوى اليومي")
        '
        'chkMuteOccasion
        '
        Me.ConfigureCheck(Me.chkMuteOccasion, "كتم المناسبات")
        '
        'chkDeviceSound
        '
        Me.ConfigureCheck(Me.chkDeviceSound, "تشغيل الصوت إن سمحت الشركة")
        '
        'pnlSettingsFooter
        '
        Me.pnlSettingsFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlSettingsFooter.Controls.Add(Me.lblPermission)
        Me.pnlSettingsFooter.Controls.Add(Me.btnRefreshPackage)
        Me.pnlSettingsFooter.Controls.Add(Me.btnPermissionLock)
        Me.pnlSettingsFooter.Controls.Add(Me.btnSave)
        Me.pnlSettingsFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSettingsFooter.Location = New System.Drawing.Point(0, 645)
        Me.pnlSettingsFooter.Name = "pnlSettingsFooter"
        Me.pnlSettingsFooter.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlSettingsFooter.Size = New System.Drawing.Size(900, 45)
        Me.pnlSettingsFooter.TabIndex = 2
        '
        'lblPermission
        '
        Me.lblPermission.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblPermission.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPermission.Location = New System.Drawing.Point(53, 2)
        Me.lblPermission.Name = "lblPermission"
        Me.lblPermission.Padding = New System.Windows.Forms.Padding(12, 0, 12, 0)
        Me.lblPermission.Size = New System.Drawing.Size(743, 41)
        Me.lblPermission.TabIndex = 3
        '
        'btnRefreshPackage
        '
        Me.ConfigureCommandButton(Me.btnRefreshPackage, "تحديث البيانات")
        Me.btnRefreshPackage.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnRefreshPackage.ImageOptions.SvgImage = CType(resources.GetObject("btnRefreshPackage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRefreshPackage.Name = "btnRefreshPackage"
        Me.btnRefreshPackage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnRefreshPackage.Size = New System.Drawing.Size(51, 41)
        '
        'btnPermissionLock
        '
        Me.ConfigureCommandButton(Me.btnPermissionLock, "إعدادات الشركة مقفلة لعدم توفر صلاحية BarSetting")
        Me.btnPermissionLock.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnPermissionLock.ImageOptions.SvgImage = CType(resources.GetObject("btnPermissionLock.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPermissionLock.Name = "btnPermissionLock"
        Me.btnPermissionLock.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPermissionLock.Size = New System.Drawing.Size(51, 41)
        '
        'btnSave
        '
        Me.ConfigureCommandButton(Me.btnSave, "حفظ الإعدادات")
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSave.ImageOptions.SvgImage = CType(resources.GetObject("btnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnSave.Size = New System.Drawing.Size(51, 41)
        '
        'FrmVelratoReligiousLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 690)
        Me.Controls.Add(Me.tabs)
        Me.Controls.Add(Me.pnlSettingsFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(820, 640)
        Me.Name = "FrmVelratoReligiousLibrary"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "مواقيت الصلاة والمكتبة الدينية"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderText.ResumeLayout(False)
        CType(Me.tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabs.ResumeLayout(False)
        Me.tabLibrary.ResumeLayout(False)
        CType(Me.pnlContentDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContentDetails.ResumeLayout(False)
        CType(Me.txtContent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSettings.ResumeLayout(False)
        Me.settingsLayout.ResumeLayout(False)
        CType(Me.grpCompany, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpCompany.ResumeLayout(False)
        Me.companyLayout.ResumeLayout(False)
        Me.companyCityLayout.ResumeLayout(False)
        CType(Me.cmbCompanyCity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompanyPanel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompanyPrayer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompanyContent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompanyOccasion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompanySound.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpDevice.ResumeLayout(False)
        Me.deviceLayout.ResumeLayout(False)
        Me.deviceCityLayout.ResumeLayout(False)
        CType(Me.cmbDeviceCity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMutePrayer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMuteContent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMuteOccasion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDeviceSound.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlSettingsFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSettingsFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabPrayer As XtraTabPage
    Friend WithEvents lblTimetableCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents gridTimetable As DevExpress.XtraGrid.GridControl
    Friend WithEvents viewTimetable As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colPrayer As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrayerTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlHeaderText As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblFormTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFormSubtitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblPackageStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnHeaderIcon As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabLibrary As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabSettings As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents lstContent As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents pnlContentDetails As DevExpress.XtraEditors.PanelControl
    Friend WithEvents txtContent As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents lblReference As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSource As DevExpress.XtraEditors.LabelControl
    Friend WithEvents settingsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpCompany As DevExpress.XtraEditors.GroupControl
    Friend WithEvents companyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents companyCityLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblCompanyCity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbCompanyCity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblCompanyExplanation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkCompanyPanel As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkCompanyPrayer As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkCompanyContent As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkCompanyOccasion As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkCompanySound As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpDevice As DevExpress.XtraEditors.GroupControl
    Friend WithEvents deviceLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents deviceCityLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDeviceCity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbDeviceCity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDeviceExplanation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkMutePrayer As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkMuteContent As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkMuteOccasion As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDeviceSound As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents pnlSettingsFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblPermission As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnRefreshPackage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPermissionLock As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
End Class
