<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSilaReligiousPanelHorizontal
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            DetachRuntime()
            RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        End If
        MyBase.Dispose(disposing)
        If disposing Then
            If _singleLineContentFont IsNot Nothing Then
                _singleLineContentFont.Dispose()
                _singleLineContentFont = Nothing
            End If
            If _twoLineContentFont IsNot Nothing Then
                _twoLineContentFont.Dispose()
                _twoLineContentFont = Nothing
            End If
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcSilaReligiousPanelHorizontal))
        Me.components = New System.ComponentModel.Container()
        Me.refreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.contentRotationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cardPanel = New DevExpress.XtraEditors.PanelControl()
        Me.layoutRoot = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.headerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblCity = New DevExpress.XtraEditors.LabelControl()
        Me.lblDates = New DevExpress.XtraEditors.LabelControl()
        Me.btnLibrary = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlSound = New DevExpress.XtraEditors.PanelControl()
        Me.btnSoundOn = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSoundMuted = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlNextPrayer = New DevExpress.XtraEditors.PanelControl()
        Me.nextPrayerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblNextPrayer = New DevExpress.XtraEditors.LabelControl()
        Me.lblNextPrayerTime = New DevExpress.XtraEditors.LabelControl()
        Me.lblCountdown = New DevExpress.XtraEditors.LabelControl()
        Me.prayerTable = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlFajr = New DevExpress.XtraEditors.PanelControl()
        Me.lblFajr = New DevExpress.XtraEditors.LabelControl()
        Me.lblFajrCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlSunrise = New DevExpress.XtraEditors.PanelControl()
        Me.lblSunrise = New DevExpress.XtraEditors.LabelControl()
        Me.lblSunriseCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlDhuhr = New DevExpress.XtraEditors.PanelControl()
        Me.lblDhuhr = New DevExpress.XtraEditors.LabelControl()
        Me.lblDhuhrCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlAsr = New DevExpress.XtraEditors.PanelControl()
        Me.lblAsr = New DevExpress.XtraEditors.LabelControl()
        Me.lblAsrCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlMaghrib = New DevExpress.XtraEditors.PanelControl()
        Me.lblMaghrib = New DevExpress.XtraEditors.LabelControl()
        Me.lblMaghribCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlIsha = New DevExpress.XtraEditors.PanelControl()
        Me.lblIsha = New DevExpress.XtraEditors.LabelControl()
        Me.lblIshaCaption = New DevExpress.XtraEditors.LabelControl()
        Me.pnlSmartContent = New DevExpress.XtraEditors.PanelControl()
        Me.contentLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlRotatingContent = New DevExpress.XtraEditors.PanelControl()
        Me.lblSmartContent = New DevExpress.XtraEditors.LabelControl()
        Me.pnlActiveNotice = New DevExpress.XtraEditors.PanelControl()
        Me.lblActiveNotice = New DevExpress.XtraEditors.LabelControl()
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cardPanel.SuspendLayout()
        Me.layoutRoot.SuspendLayout()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.headerLayout.SuspendLayout()
        CType(Me.pnlSound, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSound.SuspendLayout()
        CType(Me.pnlNextPrayer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNextPrayer.SuspendLayout()
        Me.nextPrayerLayout.SuspendLayout()
        Me.prayerTable.SuspendLayout()
        CType(Me.pnlFajr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFajr.SuspendLayout()
        CType(Me.pnlSunrise, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSunrise.SuspendLayout()
        CType(Me.pnlDhuhr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDhuhr.SuspendLayout()
        CType(Me.pnlAsr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAsr.SuspendLayout()
        CType(Me.pnlMaghrib, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMaghrib.SuspendLayout()
        CType(Me.pnlIsha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlIsha.SuspendLayout()
        CType(Me.pnlSmartContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSmartContent.SuspendLayout()
        Me.contentLayout.SuspendLayout()
        CType(Me.pnlRotatingContent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRotatingContent.SuspendLayout()
        CType(Me.pnlActiveNotice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlActiveNotice.SuspendLayout()
        Me.SuspendLayout()
        Me.refreshTimer.Interval = 30000
        Me.contentRotationTimer.Interval = 60000
        Me.cardPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.cardPanel.Controls.Add(Me.layoutRoot)
        Me.cardPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cardPanel.Location = New System.Drawing.Point(3, 3)
        Me.cardPanel.Name = "cardPanel"
        Me.cardPanel.Padding = New System.Windows.Forms.Padding(4)
        Me.cardPanel.Size = New System.Drawing.Size(404, 158)
        Me.cardPanel.TabIndex = 0
        Me.layoutRoot.ColumnCount = 1
        Me.layoutRoot.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutRoot.Controls.Add(Me.pnlHeader, 0, 0)
        Me.layoutRoot.Controls.Add(Me.lblDates, 0, 1)
        Me.layoutRoot.Controls.Add(Me.pnlNextPrayer, 0, 2)
        Me.layoutRoot.Controls.Add(Me.prayerTable, 0, 3)
        Me.layoutRoot.Controls.Add(Me.pnlSmartContent, 0, 4)
        Me.layoutRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutRoot.Location = New System.Drawing.Point(6, 6)
        Me.layoutRoot.Margin = New System.Windows.Forms.Padding(0)
        Me.layoutRoot.Name = "layoutRoot"
        Me.layoutRoot.RowCount = 5
        Me.layoutRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.layoutRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.layoutRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.layoutRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.layoutRoot.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.layoutRoot.Size = New System.Drawing.Size(392, 146)
        Me.layoutRoot.TabIndex = 0
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.headerLayout)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(392, 24)
        Me.pnlHeader.TabIndex = 0
        Me.headerLayout.ColumnCount = 4
        Me.headerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.headerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.headerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.headerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.headerLayout.Controls.Add(Me.lblCity, 0, 0)
        Me.headerLayout.Controls.Add(Me.pnlSound, 1, 0)
        Me.headerLayout.Controls.Add(Me.btnLibrary, 2, 0)
        Me.headerLayout.Controls.Add(Me.btnSettings, 3, 0)
        Me.headerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.headerLayout.Location = New System.Drawing.Point(0, 0)
        Me.headerLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.headerLayout.Name = "headerLayout"
        Me.headerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.headerLayout.RowCount = 1
        Me.headerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.headerLayout.Size = New System.Drawing.Size(392, 24)
        Me.headerLayout.TabIndex = 0
        ConfigureHeaderLabel(Me.lblCity, SingleLineContentFontSize, True, DevExpress.Utils.HorzAlignment.Center)
        Me.lblCity.Name = "lblCity"
        ConfigureHeaderLabel(Me.lblDates, 7.75!, False, DevExpress.Utils.HorzAlignment.Center)
        Me.lblDates.Name = "lblDates"
        Me.lblDates.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblCity.Text = "مواقيت الصلاة"
        Me.lblDates.Text = "—"
        ConfigureHeaderButton(Me.btnLibrary, "المواقيت والمكتبة")
        Me.btnLibrary.Name = "btnLibrary"
        Me.btnLibrary.ImageOptions.SvgImage = CType(resources.GetObject("btnLibrary.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLibrary.ImageOptions.SvgImageSize = New System.Drawing.Size(17, 17)
        ConfigureHeaderButton(Me.btnSettings, "الإعدادات")
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.ImageOptions.SvgImage = CType(resources.GetObject("btnSettings.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSettings.ImageOptions.SvgImageSize = New System.Drawing.Size(17, 17)
        Me.pnlSound.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlSound.Controls.Add(Me.btnSoundOn)
        Me.pnlSound.Controls.Add(Me.btnSoundMuted)
        Me.pnlSound.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSound.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSound.Name = "pnlSound"
        ConfigureHeaderButton(Me.btnSoundOn, "الصوت مفعل؛ انقر للكتم حتى نهاية الجلسة")
        Me.btnSoundOn.Name = "btnSoundOn"
        Me.btnSoundOn.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("SoundOnSvg")))))
        Me.btnSoundOn.ImageOptions.SvgImageSize = New System.Drawing.Size(17, 17)
        ConfigureHeaderButton(Me.btnSoundMuted, "الصوت مكتوم")
        Me.btnSoundMuted.Name = "btnSoundMuted"
        Me.btnSoundMuted.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("SoundMutedSvg")))))
        Me.btnSoundMuted.ImageOptions.SvgImageSize = New System.Drawing.Size(17, 17)
        Me.btnSoundMuted.Visible = False
        Me.pnlNextPrayer.Appearance.BackColor = System.Drawing.Color.FromArgb(36, 96, 175)
        Me.pnlNextPrayer.Appearance.Options.UseBackColor = True
        Me.pnlNextPrayer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlNextPrayer.Controls.Add(Me.nextPrayerLayout)
        Me.pnlNextPrayer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlNextPrayer.Location = New System.Drawing.Point(0, 42)
        Me.pnlNextPrayer.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlNextPrayer.Name = "pnlNextPrayer"
        Me.pnlNextPrayer.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.pnlNextPrayer.Size = New System.Drawing.Size(392, 38)
        Me.pnlNextPrayer.TabIndex = 1
        Me.nextPrayerLayout.BackColor = System.Drawing.Color.Transparent
        Me.nextPrayerLayout.ColumnCount = 3
        Me.nextPrayerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.0!))
        Me.nextPrayerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 24.0!))
        Me.nextPrayerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.0!))
        Me.nextPrayerLayout.Controls.Add(Me.lblNextPrayer, 0, 0)
        Me.nextPrayerLayout.Controls.Add(Me.lblNextPrayerTime, 1, 0)
        Me.nextPrayerLayout.Controls.Add(Me.lblCountdown, 2, 0)
        Me.nextPrayerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nextPrayerLayout.Location = New System.Drawing.Point(3, 2)
        Me.nextPrayerLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.nextPrayerLayout.Name = "nextPrayerLayout"
        Me.nextPrayerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.nextPrayerLayout.RowCount = 1
        Me.nextPrayerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.nextPrayerLayout.Size = New System.Drawing.Size(386, 32)
        Me.nextPrayerLayout.TabIndex = 0
        ConfigureNextLabel(Me.lblNextPrayer, 10.5!, DevExpress.Utils.HorzAlignment.Center)
        Me.lblNextPrayer.Name = "lblNextPrayer"
        Me.lblNextPrayer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblNextPrayer.ToolTip = "عرض المواقيت والمكتبة"
        ConfigureNextLabel(Me.lblNextPrayerTime, 15.5!, DevExpress.Utils.HorzAlignment.Center)
        Me.lblNextPrayerTime.Name = "lblNextPrayerTime"
        ConfigureNextLabel(Me.lblCountdown, 8.0!, DevExpress.Utils.HorzAlignment.Center)
        Me.lblCountdown.Name = "lblCountdown"
        Me.lblNextPrayer.Text = "الصلاة القادمة"
        Me.lblNextPrayerTime.Text = "—"
        Me.lblCountdown.Text = "—"
        Me.prayerTable.ColumnCount = 6
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.prayerTable.Controls.Add(Me.pnlFajr, 0, 0)
        Me.prayerTable.Controls.Add(Me.pnlSunrise, 1, 0)
        Me.prayerTable.Controls.Add(Me.pnlDhuhr, 2, 0)
        Me.prayerTable.Controls.Add(Me.pnlAsr, 3, 0)
        Me.prayerTable.Controls.Add(Me.pnlMaghrib, 4, 0)
        Me.prayerTable.Controls.Add(Me.pnlIsha, 5, 0)
        Me.prayerTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.prayerTable.Location = New System.Drawing.Point(0, 80)
        Me.prayerTable.Margin = New System.Windows.Forms.Padding(0)
        Me.prayerTable.Name = "prayerTable"
        Me.prayerTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.prayerTable.RowCount = 1
        Me.prayerTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.prayerTable.Size = New System.Drawing.Size(392, 40)
        Me.prayerTable.TabIndex = 2
        ConfigurePrayerCell(Me.pnlFajr, Me.lblFajrCaption, Me.lblFajr, "الفجر")
        Me.pnlFajr.Name = "pnlFajr"
        Me.lblFajrCaption.Name = "lblFajrCaption"
        Me.lblFajr.Name = "lblFajr"
        ConfigurePrayerCell(Me.pnlSunrise, Me.lblSunriseCaption, Me.lblSunrise, "الشروق")
        Me.pnlSunrise.Name = "pnlSunrise"
        Me.lblSunriseCaption.Name = "lblSunriseCaption"
        Me.lblSunrise.Name = "lblSunrise"
        ConfigurePrayerCell(Me.pnlDhuhr, Me.lblDhuhrCaption, Me.lblDhuhr, "الظهر")
        Me.pnlDhuhr.Name = "pnlDhuhr"
        Me.lblDhuhrCaption.Name = "lblDhuhrCaption"
        Me.lblDhuhr.Name = "lblDhuhr"
        ConfigurePrayerCell(Me.pnlAsr, Me.lblAsrCaption, Me.lblAsr, "العصر")
        Me.pnlAsr.Name = "pnlAsr"
        Me.lblAsrCaption.Name = "lblAsrCaption"
        Me.lblAsr.Name = "lblAsr"
        ConfigurePrayerCell(Me.pnlMaghrib, Me.lblMaghribCaption, Me.lblMaghrib, "المغرب")
        Me.pnlMaghrib.Name = "pnlMaghrib"
        Me.lblMaghribCaption.Name = "lblMaghribCaption"
        Me.lblMaghrib.Name = "lblMaghrib"
        ConfigurePrayerCell(Me.pnlIsha, Me.lblIshaCaption, Me.lblIsha, "العشاء")
        Me.pnlIsha.Name = "pnlIsha"
        Me.lblIshaCaption.Name = "lblIshaCaption"
        Me.lblIsha.Name = "lblIsha"
        Me.pnlSmartContent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlSmartContent.Controls.Add(Me.contentLayout)
        Me.pnlSmartContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSmartContent.Location = New System.Drawing.Point(0, 120)
        Me.pnlSmartContent.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlSmartContent.Name = "pnlSmartContent"
        Me.pnlSmartContent.Padding = New System.Windows.Forms.Padding(2)
        Me.pnlSmartContent.Size = New System.Drawing.Size(392, 26)
        Me.pnlSmartContent.TabIndex = 3
        Me.contentLayout.ColumnCount = 2
        Me.contentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.contentLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.contentLayout.Controls.Add(Me.pnlRotatingContent, 0, 0)
        Me.contentLayout.Controls.Add(Me.pnlActiveNotice, 1, 0)
        Me.contentLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.contentLayout.Location = New System.Drawing.Point(2, 2)
        Me.contentLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.contentLayout.Name = "contentLayout"
        Me.contentLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.contentLayout.RowCount = 1
        Me.contentLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.contentLayout.Size = New System.Drawing.Size(388, 36)
        Me.contentLayout.TabIndex = 0
        Me.pnlRotatingContent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRotatingContent.Controls.Add(Me.lblSmartContent)
        Me.pnlRotatingContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRotatingContent.Location = New System.Drawing.Point(147, 0)
        Me.pnlRotatingContent.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlRotatingContent.Name = "pnlRotatingContent"
        Me.pnlRotatingContent.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.pnlRotatingContent.Size = New System.Drawing.Size(249, 36)
        Me.pnlRotatingContent.TabIndex = 0
        Me.pnlRotatingContent.Cursor = System.Windows.Forms.Cursors.Hand
        ConfigureContentLabel(Me.lblSmartContent, True)
        Me.lblSmartContent.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSmartContent.Name = "lblSmartContent"
        Me.lblSmartContent.Text = "آية وذكر وحديث"
        Me.pnlActiveNotice.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlActiveNotice.Controls.Add(Me.lblActiveNotice)
        Me.pnlActiveNotice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlActiveNotice.Location = New System.Drawing.Point(0, 0)
        Me.pnlActiveNotice.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlActiveNotice.Name = "pnlActiveNotice"
        Me.pnlActiveNotice.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.pnlActiveNotice.Size = New System.Drawing.Size(138, 36)
        Me.pnlActiveNotice.TabIndex = 1
        ConfigureContentLabel(Me.lblActiveNotice, True)
        Me.lblActiveNotice.Name = "lblActiveNotice"
        Me.lblActiveNotice.Text = "تذكير ديني"
        Me.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.cardPanel)
        Me.MinimumSize = New System.Drawing.Size(370, 104)
        Me.Name = "UcSilaReligiousPanelHorizontal"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(410, 164)
        CType(Me.cardPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cardPanel.ResumeLayout(False)
        Me.layoutRoot.ResumeLayout(False)
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.headerLayout.ResumeLayout(False)
        CType(Me.pnlSound, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSound.ResumeLayout(False)
        CType(Me.pnlNextPrayer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNextPrayer.ResumeLayout(False)
        Me.nextPrayerLayout.ResumeLayout(False)
        Me.prayerTable.ResumeLayout(False)
        CType(Me.pnlFajr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFajr.ResumeLayout(False)
        CType(Me.pnlSunrise, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSunrise.ResumeLayout(False)
        CType(Me.pnlDhuhr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDhuhr.ResumeLayout(False)
        CType(Me.pnlAsr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAsr.ResumeLayout(False)
        CType(Me.pnlMaghrib, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMaghrib.ResumeLayout(False)
        CType(Me.pnlIsha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlIsha.ResumeLayout(False)
        CType(Me.pnlSmartContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSmartContent.ResumeLayout(False)
        Me.contentLayout.ResumeLayout(False)
        CType(Me.pnlRotatingContent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRotatingContent.ResumeLayout(False)
        CType(Me.pnlActiveNotice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlActiveNotice.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents refreshTimer As Timer
    Friend WithEvents contentRotationTimer As Timer
    Friend WithEvents cardPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents layoutRoot As TableLayoutPanel
    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents headerLayout As TableLayoutPanel
    Friend WithEvents lblCity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDates As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnLibrary As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSettings As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pnlSound As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnSoundOn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSoundMuted As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pnlNextPrayer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents nextPrayerLayout As TableLayoutPanel
    Friend WithEvents lblNextPrayer As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblNextPrayerTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCountdown As DevExpress.XtraEditors.LabelControl
    Friend WithEvents prayerTable As TableLayoutPanel
    Friend WithEvents pnlFajr As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblFajrCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblFajr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlSunrise As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblSunriseCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSunrise As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlDhuhr As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblDhuhrCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDhuhr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlAsr As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblAsrCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblAsr As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlMaghrib As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblMaghribCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMaghrib As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlIsha As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblIshaCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblIsha As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlSmartContent As DevExpress.XtraEditors.PanelControl
    Friend WithEvents contentLayout As TableLayoutPanel
    Friend WithEvents pnlRotatingContent As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblSmartContent As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlActiveNotice As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblActiveNotice As DevExpress.XtraEditors.LabelControl
End Class
