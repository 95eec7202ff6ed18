' A DevExpress dialog that shows the active religious content package from a runtime service in
' three areas: a list of active content items with their text and references, today's prayer
' timetable, and company and device notification settings with city pickers. The runtime
' constructor loads the library, settings and timetable, then records the package identity it has
' bound. Snapshot events from the runtime are marshalled to the UI thread; they refresh only the
' status label when the identity is unchanged, and rebuild the package-dependent controls when it
' differs. Saving writes company settings (only with permission) before device state and closes
' the form. Handlers are detached on close.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmVelratoReligiousLibrary
    ''' <summary>
    ''' Shared by the design-time placeholder state and by the empty-catalog check before saving.
    ''' </summary>
    Private Const MissingCityCatalogMessage As String = "تعذر تحميل قائمة المدن."
    ''' <summary>
    ''' Nothing when the parameterless constructor is used, which is why the refresh and reload
    ''' paths check it before touching the runtime.
    ''' </summary>
    Private ReadOnly _runtime As VelratoReligiousRuntimeService
    Private ReadOnly _canManageCompanySettings As Boolean
    ''' <summary>
    ''' Kept in the same order as the combo's items, so a combo SelectedIndex is also a valid index
    ''' into this list for SelectedCode and FindIndex.
    ''' </summary>
    Private ReadOnly _companyCityItems As New List(Of SilaReligiousCitySelectionItem)
    Private ReadOnly _deviceCityItems As New List(Of SilaReligiousCitySelectionItem)
    ''' <summary>
    ''' Mirrors lstContent.Items; LoadLibrary clears and refills both together.
    ''' </summary>
    Private ReadOnly _contentItems As New List(Of VelratoReligiousContentListItem)
    ''' <summary>
    ''' Re-entrance guard for the async refresh, because the click handler awaits and the button
    ''' could otherwise start a second check.
    ''' </summary>
    Private _refreshingPackage As Boolean
    ''' <summary>
    ''' While set, RuntimeSnapshotChanged ignores every event, so the runtime's own notifications
    ''' during a save cannot rebuild the controls being read.
    ''' </summary>
    Private _savingSettings As Boolean
    ''' <summary>
    ''' Holds "PackageId|ReleaseSequence" for the package that the list and city combos were last
    ''' built from; ReloadAfterPackageChange compares against it.
    ''' </summary>
    Private _boundPackageIdentity As String
    ''' <summary>
    ''' The table currently bound to the grid, kept so it can be disposed when it is replaced and
    ''' when the form closes.
    ''' </summary>
    Private _timetableData As System.Data.DataTable

    ''' <summary>
    ''' Designer path: the runtime stays Nothing, and the form shows the disabled placeholder state.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        ApplyTheme()
        ShowDesignTimeUnavailableState()
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor, so the theme and placeholder state are applied
    ''' first; this constructor then re-enables the buttons and overwrites the placeholders with
    ''' real data. openSettings takes priority over openTimetable.
    ''' </summary>
    Public Sub New(runtime As VelratoReligiousRuntimeService, canManageCompanySettings As Boolean, openSettings As Boolean, Optional openTimetable As Boolean = False)
        Me.New()
        _runtime = runtime
        _canManageCompanySettings = canManageCompanySettings
        btnSave.Enabled = True
        btnRefreshPackage.Enabled = True
        ' Subscribed before loading so no change is missed; DetachLibraryRuntime removes it on
        ' close.
        AddHandler _runtime.SnapshotChanged, AddressOf RuntimeSnapshotChanged
        LoadLibrary()
        LoadSettings()
        RefreshTimetable()
        ' Captured after the first load, so later snapshot events compare against what is actually
        ' shown.
        _boundPackageIdentity = CurrentPackageIdentity()
        If openSettings Then tabs.SelectedTabPage = tabSettings
        If openTimetable AndAlso Not openSettings Then tabs.SelectedTabPage = tabPrayer
    End Sub

    Private Sub ConfigureDetailLabel(label As DevExpress.XtraEditors.LabelControl, text As String)
        label.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        label.Appearance.Options.UseFont = True
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        label.Text = text
    End Sub

    ''' <summary>
    ''' With RightToLeft set, column 0 is drawn on the right, so the combo takes the right 72% and
    ''' its caption the left 28%.
    ''' </summary>
    Private Sub ConfigureCityLayout(layout As TableLayoutPanel, combo As DevExpress.XtraEditors.ComboBoxEdit, label As DevExpress.XtraEditors.LabelControl, caption As String)
        layout.ColumnCount = 2
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 72))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 28))
        layout.Controls.Add(combo, 0, 0)
        layout.Controls.Add(label, 1, 0)
        layout.Dock = DockStyle.Fill
        layout.Margin = New Padding(4)
        layout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        layout.RowCount = 1
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ConfigureCombo(combo)
        label.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        label.Dock = DockStyle.Fill
        label.Text = caption
    End Sub

    Private Sub ConfigureCombo(control As DevExpress.XtraEditors.ComboBoxEdit)
        control.Dock = DockStyle.Fill
        control.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        control.Properties.Appearance.Options.UseFont = True
        control.Properties.Appearance.Options.UseTextOptions = True
        control.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ' Typing is disabled, so the combo's value always comes from its item list and
        ' SelectedIndex stays meaningful.
        control.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        control.Margin = New Padding(6)
    End Sub

    Private Sub ConfigureExplanationLabel(control As DevExpress.XtraEditors.LabelControl, text As String)
        control.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        control.Appearance.Options.UseFont = True
        control.Appearance.Options.UseTextOptions = True
        control.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        control.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        control.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        control.Dock = DockStyle.Fill
        control.Padding = New Padding(8, 0, 8, 0)
        control.Text = text
    End Sub

    Private Sub ConfigureCheck(control As DevExpress.XtraEditors.CheckEdit, caption As String)
        control.Dock = DockStyle.Fill
        control.Properties.Caption = caption
        control.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        control.Properties.Appearance.Options.UseFont = True
        control.Margin = New Padding(10, 3, 10, 3)
    End Sub

    ''' <summary>
    ''' Icon-only button: it never takes focus or a tab stop, and the tooltip carries its meaning.
    ''' </summary>
    Private Sub ConfigureCommandButton(button As DevExpress.XtraEditors.SimpleButton, toolTip As String)
        button.AllowFocus = False
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New System.Drawing.Size(51, 41)
        button.TabStop = False
        button.ToolTip = toolTip
    End Sub

    Private Sub RefreshTimetable()
        If _runtime Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        ' The day is chosen at a fixed UTC+2 offset, not the machine's zone; for example 23:30 at
        ' UTC+1 is 00:30 at UTC+2, so the next day's snapshot is requested.
        BindTimetable(_runtime.GetDaySnapshot(DateTimeOffset.Now.ToOffset(TimeSpan.FromHours(2))))
    End Sub

    ''' <summary>
    ''' Always builds a new two-column table; when the snapshot is unavailable the table stays empty
    ''' and only the caption explains why.
    ''' </summary>
    Private Sub BindTimetable(snapshot As SilaReligiousDaySnapshot)
        Dim table As New System.Data.DataTable()
        table.Columns.Add("PrayerCaption", GetType(String))
        table.Columns.Add("PrayerTime", GetType(String))
        ' Every part must be present; a snapshot flagged available but with no Times is still
        ' treated as unavailable.
        Dim isAvailable As Boolean = snapshot IsNot Nothing AndAlso snapshot.IsAvailable AndAlso snapshot.Times IsNot Nothing
        ' The city name and a " · " separator are prefixed only when the snapshot has a city; the
        ' date is shown as yyyy/MM/dd.
        lblTimetableCaption.Text = If(Not isAvailable, "المواقيت غير متاحة حالياً",
            (If(snapshot.City Is Nothing, String.Empty, snapshot.City.NameAr & " · ")) & snapshot.GregorianDate.ToString("yyyy/MM/dd"))
        If isAvailable Then
            ' Row i is read through CType(i, SilaReligiousPrayerName), so this caption order
            ' must match that enum's numeric values. On Fridays only the third caption changes;
            ' the time stays the same.
            Dim captions() As String = {"الفجر", "الشروق", If(snapshot.GregorianDate.DayOfWeek = DayOfWeek.Friday, "الجمعة", "الظهر"), "العصر", "المغرب", "العشاء"}
            For i As Integer = 0 To captions.Length - 1
                Dim value As TimeSpan = snapshot.Times.GetValue(CType(i, SilaReligiousPrayerName))
                ' The offset is added to the day's midnight and formatted as h:mm, a 12-hour time
                ' with no AM/PM; a 13:05 offset shows as "1:05".
                table.Rows.Add(captions(i), snapshot.GregorianDate.Date.Add(value).ToString("h:mm", System.Globalization.CultureInfo.InvariantCulture))
            Next
        End If
        ' BeginUpdate and EndUpdate are paired through Finally, so the grid is repainted once and
        ' is never left locked if binding throws.
        gridTimetable.BeginUpdate()
        Try
            Dim oldTable As System.Data.DataTable = _timetableData
            _timetableData = table
            gridTimetable.DataSource = table
            ' The previous table is disposed only after the grid points at the new one, so the
            ' grid never holds a disposed source.
            If oldTable IsNot Nothing Then oldTable.Dispose()
        Finally
            gridTimetable.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Placeholder for the designer or a missing runtime: all editing is disabled. The runtime
    ''' constructor later re-enables the buttons, and BindCityCatalog sets the combos.
    ''' </summary>
    Private Sub ShowDesignTimeUnavailableState()
        lblPackageStatus.Text = MissingCityCatalogMessage
        lblPackageStatus.ToolTip = lblPackageStatus.Text
        cmbCompanyCity.Enabled = False
        cmbDeviceCity.Enabled = False
        btnSave.Enabled = False
        btnRefreshPackage.Enabled = False
        btnPermissionLock.Visible = True
        txtContent.Text = "ستظهر المكتبة بعد تحميل البيانات."
        lblReference.Text = "المرجع: —"
        lblSource.Text = String.Empty
        lblPermission.Text = "معاينة تصميم شاشة المكتبة والإعدادات."
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the active package and skips null and inactive items. Items are
    ''' ordered by Category, then by Id.
    ''' </summary>
    Private Sub LoadLibrary()
        lstContent.Items.Clear()
        _contentItems.Clear()
        Dim package = _runtime.ActivePackage
        ' With no package, the detail area gets placeholder text and the list stays empty.
        If package Is Nothing Then
            txtContent.Text = "البيانات غير متاحة."
            lblReference.Text = "المرجع: —"
            lblSource.Text = String.Empty
            Return
        End If
        For Each item In package.ContentItems.Where(Function(value) value IsNot Nothing AndAlso value.Active). _
                OrderBy(Function(value) value.Category). _
                ThenBy(Function(value) value.Id)
            Dim listItem As New VelratoReligiousContentListItem(item)
            _contentItems.Add(listItem)
            lstContent.Items.Add(listItem)
        Next
        If lstContent.Items.Count = 0 Then
            txtContent.Text = "لا تتوفر نصوص دينية حالياً."
            lblReference.Text = "المرجع: —"
            lblSource.Text = String.Empty
        Else
            ' Selecting the first item lets ContentSelectionChanged fill the text and reference
            ' labels.
            lstContent.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Reads CompanySettings and DeviceState without null checks, so both must be available from
    ''' the runtime.
    ''' </summary>
    Private Sub LoadSettings()
        Dim company = _runtime.CompanySettings
        Dim device = _runtime.DeviceState
        BindCityCatalog(company.CityCode, device.CityOverrideCode)
        chkCompanyPanel.Checked = company.PanelEnabled
        chkCompanyPrayer.Checked = company.PrayerNotifications
        chkCompanyContent.Checked = company.DailyContentNotifications
        chkCompanyOccasion.Checked = company.OccasionNotifications
        chkCompanySound.Checked = company.NotificationSound
        chkMutePrayer.Checked = device.MutePrayerNotifications
        chkMuteContent.Checked = device.MuteDailyContentNotifications
        chkMuteOccasion.Checked = device.MuteOccasionNotifications
        chkDeviceSound.Checked = device.SoundEnabled
        ' Without permission, the company group is disabled but the device options stay editable,
        ' and the lock icon signals why.
        grpCompany.Enabled = _canManageCompanySettings
        btnPermissionLock.Visible = Not _canManageCompanySettings
        lblPermission.Text = If(_canManageCompanySettings,
            "تُطبّق إعدادات هذا الجهاز في حدود ما تسمح به الشركة.",
            "إعدادات الشركة مقفلة لعدم توفر صلاحية BarSetting؛ يمكنك تعديل إعدادات هذا الجهاز فقط.")
        UpdatePackageStatus()
    End Sub

    ''' <summary>
    ''' Builds a separate item list for each combo from the same city catalog and package health.
    ''' The company combo needs both an enabled selection and permission, and a disabled combo shows
    ''' the selection's message as its prompt.
    ''' </summary>
    Private Sub BindCityCatalog(companyCityCode As String, deviceCityCode As String)
        Dim cities = _runtime.Cities
        Dim health = _runtime.PackageHealth
        Dim companySelection = SilaReligiousCitySelection.Build(cities, False, health)
        Dim deviceSelection = SilaReligiousCitySelection.Build(cities, False, health)
        _companyCityItems.Clear()
        _companyCityItems.AddRange(companySelection.Items)
        _deviceCityItems.Clear()
        _deviceCityItems.AddRange(deviceSelection.Items)
        cmbCompanyCity.Properties.Items.Clear()
        cmbDeviceCity.Properties.Items.Clear()
        cmbCompanyCity.Properties.Items.AddRange(_companyCityItems.Cast(Of Object)().ToArray())
        cmbDeviceCity.Properties.Items.AddRange(_deviceCityItems.Cast(Of Object)().ToArray())
        cmbCompanyCity.Enabled = companySelection.Enabled AndAlso _canManageCompanySettings
        cmbDeviceCity.Enabled = deviceSelection.Enabled
        cmbCompanyCity.Properties.NullValuePrompt = If(companySelection.Enabled, "اختر مدينة الشركة", companySelection.MessageAr)
        cmbDeviceCity.Properties.NullValuePrompt = If(deviceSelection.Enabled, "اختر مدينة هذا الجهاز", deviceSelection.MessageAr)
        ' Selection is reset and then matched by code, so a code missing from the catalog leaves
        ' the combo empty.
        SelectCity(cmbCompanyCity, _companyCityItems, companyCityCode, False)
        SelectCity(cmbDeviceCity, _deviceCityItems, deviceCityCode, False)
    End Sub

    ''' <summary>
    ''' Shows one of three states: data not loaded, ready (valid signature and coverage not
    ''' expired), or an update is needed.
    ''' </summary>
    Private Sub UpdatePackageStatus()
        Dim health = _runtime.PackageHealth
        If health Is Nothing OrElse Not health.IsLoaded Then
            lblPackageStatus.Text = "تعذر تحميل البيانات."
            lblPackageStatus.ToolTip = lblPackageStatus.Text
            Return
        End If
        lblPackageStatus.Text = If(health.SignatureValid AndAlso Not health.IsCoverageExpired,
            "جاهز للاستخدام",
            "تحتاج البيانات إلى تحديث.")
        lblPackageStatus.ToolTip = lblPackageStatus.Text
    End Sub

    ''' <summary>
    ''' Shows the Arabic text, with the repeat count appended after a blank line when present. The
    ''' reference label is then built from its parts joined with " • ".
    ''' </summary>
    Private Sub ContentSelectionChanged(sender As Object, e As EventArgs) Handles lstContent.SelectedIndexChanged
        Dim selected = TryCast(lstContent.SelectedItem, VelratoReligiousContentListItem)
        If selected IsNot Nothing Then
            txtContent.Text = selected.Item.TextAr & If(selected.Item.RepeatCount.HasValue,
                Environment.NewLine & Environment.NewLine & "التكرار: " & selected.Item.RepeatCount.Value.ToString(),
            String.Empty)
            ' A missing reference becomes "—"; for example, a null Reference with HadithGrade
            ' "صحيح" gives "المرجع: — • الدرجة: صحيح".
            Dim reference = If(selected.Item.Reference, "—")
            If Not String.IsNullOrWhiteSpace(selected.Item.HadithReference) Then
                reference &= " • الحديث: " & selected.Item.HadithReference
            End If
            If Not String.IsNullOrWhiteSpace(selected.Item.HadithGrade) Then
                reference &= " • الدرجة: " & selected.Item.HadithGrade
            End If
            If selected.Item.References IsNot Nothing AndAlso selected.Item.References.Count > 0 Then
                ' Blank entries are filtered out; if every entry is blank, the label still ends
                ' with the caption and an empty list.
                reference &= " • إحالات إضافية: " & String.Join("، ", selected.Item.References.Where(Function(value) Not String.IsNullOrWhiteSpace(value)))
            End If
            lblReference.Text = "المرجع: " & reference
            lblSource.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Also requires a window handle, unlike the checks elsewhere that test only disposal; it gates
    ''' work after awaits and reloads.
    ''' </summary>
    Private Function CanUpdateInterface() As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated
    End Function

    ''' <summary>
    ''' The device values are read before validation. If validation fails it returns before the save
    ''' flag is set, and Finally still clears the flag.
    ''' </summary>
    Private Sub SaveSettings(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Dim deviceCityCode As String = SilaReligiousCitySelection.SelectedCode(_deviceCityItems, cmbDeviceCity.SelectedIndex)
            Dim mutePrayer As Boolean = chkMutePrayer.Checked
            Dim muteContent As Boolean = chkMuteContent.Checked
            Dim muteOccasion As Boolean = chkMuteOccasion.Checked
            Dim deviceSound As Boolean = chkDeviceSound.Checked
            If Not ValidatePendingCity(deviceCityCode) Then Return
            _savingSettings = True
            If _canManageCompanySettings Then
                _runtime.SaveCompanySettings(New SilaReligiousCompanySettings With {
                    .PanelEnabled = chkCompanyPanel.Checked,
                    .CityCode = If(SilaReligiousCitySelection.SelectedCode(_companyCityItems, cmbCompanyCity.SelectedIndex), _runtime.CompanySettings.CityCode),
                    .PrayerNotifications = chkCompanyPrayer.Checked,
                    .DailyContentNotifications = chkCompanyContent.Checked,
                    .OccasionNotifications = chkCompanyOccasion.Checked,
                    .NotificationSound = chkCompanySound.Checked
                })
            End If
            ' The runtime's DeviceState object is modified in place and then passed back to
            ' SaveDeviceSettings.
            Dim state = _runtime.DeviceState
            state.CityOverrideCode = deviceCityCode
            state.MutePrayerNotifications = mutePrayer
            state.MuteDailyContentNotifications = muteContent
            state.MuteOccasionNotifications = muteOccasion
            state.SoundEnabled = deviceSound
            _runtime.SaveDeviceSettings(state)
            XtraMessageBox.Show("تم حفظ إعدادات اللوحة الدينية.", "الإعدادات",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The form closes only after both saves succeed; any exception shows a generic warning
            ' and leaves the form open with the user's choices intact.
            Close()
        Catch ex As Exception
            XtraMessageBox.Show("تعذر حفظ الإعدادات.", "الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            _savingSettings = False
        End Try
    End Sub

    ''' <summary>
    ''' Blocks saving when the catalog is empty, then when no device city is chosen. The company
    ''' city is not required.
    ''' </summary>
    Private Function ValidatePendingCity(deviceCityCode As String) As Boolean
        If _runtime.Cities.Count = 0 Then
            XtraMessageBox.Show(MissingCityCatalogMessage & Environment.NewLine & "حدّث البيانات ثم اختر المدينة.", "مدينة المواقيت",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If String.IsNullOrWhiteSpace(deviceCityCode) Then
            XtraMessageBox.Show("اختر مدينة مواقيت الصلاة لهذا الجهاز قبل الحفظ.", "مدينة هذا الجهاز",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            cmbDeviceCity.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' With includeCompanyDefault set and items present, the first item is the fallback; otherwise
    ''' nothing is selected. A non-negative FindIndex result then overrides the fallback.
    ''' </summary>
    Private Shared Sub SelectCity(combo As ComboBoxEdit, items As IList(Of SilaReligiousCitySelectionItem), cityCode As String, includeCompanyDefault As Boolean)
        combo.SelectedIndex = If(includeCompanyDefault AndAlso items.Count > 0, 0, -1)
        Dim index As Integer = SilaReligiousCitySelection.FindIndex(items, cityCode)
        If index >= 0 Then combo.SelectedIndex = index
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        ApplyTheme()
    End Sub

    ''' <summary>
    ''' Events are ignored while saving, after disposal, or from any sender other than this form's
    ''' runtime. Background events are queued to the UI thread with BeginInvoke.
    ''' </summary>
    Private Sub RuntimeSnapshotChanged(sender As Object, e As EventArgs)
        If Not _savingSettings Then
            If IsDisposed OrElse Disposing Then Return
            If sender IsNot _runtime Then Return
            If InvokeRequired Then
                If Not IsHandleCreated Then Return
                Try
                    BeginInvoke(New MethodInvoker(AddressOf ReloadAfterPackageChange))
                Catch ex As InvalidOperationException When IsDisposed OrElse Disposing OrElse Not IsHandleCreated
                    Return
                End Try
            Else
                ReloadAfterPackageChange()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timetable is refreshed on every event. The list and city combos are rebuilt only when
    ''' the package identity has changed.
    ''' </summary>
    Private Sub ReloadAfterPackageChange()
        If IsDisposed OrElse Disposing OrElse _runtime Is Nothing Then Return
        RefreshTimetable()
        If String.Equals(CurrentPackageIdentity(), _boundPackageIdentity, StringComparison.Ordinal) Then
            UpdatePackageStatus()
        Else
            ReloadPackageDependentInterface()
        End If
    End Sub

    ''' <summary>
    ''' The current combo selections are kept, not the stored settings, so unsaved city choices
    ''' survive a reload when their codes exist in the new catalog.
    ''' </summary>
    Private Sub ReloadPackageDependentInterface()
        If Not CanUpdateInterface() OrElse _runtime Is Nothing Then Return
        Dim visibleCompanyCityCode As String = SilaReligiousCitySelection.SelectedCode(_companyCityItems, cmbCompanyCity.SelectedIndex)
        Dim visibleDeviceCityCode As String = SilaReligiousCitySelection.SelectedCode(_deviceCityItems, cmbDeviceCity.SelectedIndex)
        LoadLibrary()
        BindCityCatalog(visibleCompanyCityCode, visibleDeviceCityCode)
        UpdatePackageStatus()
        ' Updated last, so the recorded identity matches the content just bound.
        _boundPackageIdentity = CurrentPackageIdentity()
    End Sub

    Private Function CurrentPackageIdentity() As String
        If _runtime Is Nothing Then Return "<none>"
        Dim package = _runtime.ActivePackage
        If package Is Nothing OrElse package.Manifest Is Nothing Then Return "<none>"
        Return (package.Manifest.PackageId & "") & "|" &
            package.Manifest.ReleaseSequence.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The header blends the primary colour into the surface at 18% in dark themes and 8% in light
    ''' ones. The status label blends a further 8%, and text colours are chosen against each
    ''' resulting background.
    ''' </summary>
    Private Sub ApplyTheme()
        If IsDisposed OrElse Disposing Then Return
        Dim surface As Color = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.WindowColor, Color.White)
        Dim headerColor As Color = VelratoWorkspaceThemeHelper.Blend(surface, VelratoWorkspaceThemeHelper.PrimaryColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.18F, 0.08F))
        pnlHeader.Appearance.BackColor = headerColor
        pnlHeader.Appearance.Options.UseBackColor = True
        pnlHeaderText.Appearance.BackColor = headerColor
        pnlHeaderText.Appearance.Options.UseBackColor = True
        lblFormTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(headerColor)
        lblFormTitle.Appearance.Options.UseForeColor = True
        lblFormSubtitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(headerColor)
        lblFormSubtitle.Appearance.Options.UseForeColor = True
        lblPackageStatus.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(headerColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.08F)
        lblPackageStatus.Appearance.Options.UseBackColor = True
        lblPackageStatus.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(lblPackageStatus.Appearance.BackColor)
        lblPackageStatus.Appearance.Options.UseForeColor = True
        pnlSettingsFooter.Appearance.BackColor = surface
        pnlSettingsFooter.Appearance.Options.UseBackColor = True
    End Sub

    Private Sub FormClosedCleanup(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        DetachLibraryRuntime()
    End Sub

    ''' <summary>
    ''' Removes both subscriptions so the runtime and the global look-and-feel stop calling into the
    ''' closed form, then disposes the bound timetable.
    ''' </summary>
    Private Sub DetachLibraryRuntime()
        If _runtime IsNot Nothing Then
            RemoveHandler _runtime.SnapshotChanged, AddressOf RuntimeSnapshotChanged
        End If
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        If _timetableData IsNot Nothing Then
            _timetableData.Dispose()
            _timetableData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Wraps a content item so the list shows a category caption and a short preview through
    ''' ToString.
    ''' </summary>
    Private NotInheritable Class VelratoReligiousContentListItem
        Public ReadOnly Property Item As SilaReligiousContentItem

        Public Sub New(value As SilaReligiousContentItem)
            Item = value
        End Sub

        Public Overrides Function ToString() As String
            ' Newlines are flattened to spaces, and a null text counts as empty; an 80-character
            ' result is cut to 65 characters plus "…".
            Dim text As String = CategoryCaption(Item.Category) & " — " & (Item.TextAr & "").Replace(Environment.NewLine, " ")
            If text.Length > 65 Then Return text.Substring(0, 65) & "…"
            Return text
        End Function

        Private Shared Function CategoryCaption(category As String) As String
            ' Matching is trimmed and case-insensitive, and a null category falls to the generic
            ' caption.
            Select Case (category & "").Trim().ToLowerInvariant()
                Case "quran" : Return "قرآن"
                Case "dhikr" : Return "ذكر"
                Case "hadith" : Return "حديث"
                Case "dua" : Return "دعاء"
                Case "note" : Return "ملاحظة دينية"
                Case Else : Return "محتوى"
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Async click handler: the flag and the disabled button prevent overlapping checks. After the
    ''' await, CanUpdateInterface is rechecked because the form may have closed meanwhile.
    ''' </summary>
    Private Async Sub RefreshPackage(sender As Object, e As EventArgs) Handles btnRefreshPackage.Click
        If _refreshingPackage Then Return
        _refreshingPackage = True
        btnRefreshPackage.Enabled = False
        lblPackageStatus.Text = "جاري تحديث البيانات..."
        Try
            Dim result As VelratoReligiousUpdateResult = Await _runtime.CheckForUpdatesAsync(True)
            If Not CanUpdateInterface() Then Return
            ' A returned error message and a thrown exception produce the same status text.
            ' Success rebuilds the package-dependent controls whether or not the identity changed.
            If result IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
                lblPackageStatus.Text = "تعذر تحديث البيانات. تحقق من الاتصال."
                lblPackageStatus.ToolTip = lblPackageStatus.Text
            Else
                ReloadPackageDependentInterface()
            End If
        Catch ex As Exception
            If Not CanUpdateInterface() Then Return
            lblPackageStatus.Text = "تعذر تحديث البيانات. تحقق من الاتصال."
            lblPackageStatus.ToolTip = lblPackageStatus.Text
        Finally
            _refreshingPackage = False
            ' The flag is always cleared, but the button is re-enabled only when the form can
            ' still be updated.
            If CanUpdateInterface() Then btnRefreshPackage.Enabled = True
        End Try
    End Sub
End Class
