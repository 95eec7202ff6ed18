' A dialog for choosing which city this device uses for prayer times, stored as the device's city
' override. The parameterless constructor applies the theme and leaves the picker disabled with
' the load-failure status. The runtime constructor then fills the combo from the runtime's city
' list and package health. Saving writes the chosen code into the runtime's device state and
' closes with OK. The form follows theme changes through the global style event until it closes.
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmSilaReligiousCitySetup

    Private ReadOnly _runtime As VelratoReligiousRuntimeService
    Private ReadOnly _items As New List(Of SilaReligiousCitySelectionItem)

    Public Sub New()
        InitializeComponent()
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        ApplyTheme()

        ' Starts disabled with the failure message, so a form built without a runtime never offers
        ' a save.
        cmbCity.Enabled = False
        btnSave.Enabled = False
        lblStatus.Text = "تعذر تحميل قائمة المدن."
    End Sub

    Public Sub New(runtime As VelratoReligiousRuntimeService)
        Me.New()
        If runtime Is Nothing Then
            Throw New ArgumentNullException(NameOf(runtime))
        End If
        _runtime = runtime
        BindCities()
    End Sub

    Private Sub BindCities()
        Dim selectionState As SilaReligiousCitySelectionState = SilaReligiousCitySelection.Build(_runtime.Cities, False, _runtime.PackageHealth)
        _items.Clear()
        _items.AddRange(selectionState.Items)

        cmbCity.Properties.Items.Clear()
        ' The combo gets the same items in the same order as _items, so SaveCity can map the
        ' combo's SelectedIndex straight back into _items.
        cmbCity.Properties.Items.AddRange(_items.Cast(Of Object).ToArray())
        cmbCity.Enabled = selectionState.Enabled
        btnSave.Enabled = selectionState.Enabled
        lblStatus.Text = If(selectionState.Enabled, "اختر مدينة هذا الجهاز.", "تعذر تحميل قائمة المدن.")

        ' A preselection is made only when the picker is usable and has entries.
        If selectionState.Enabled AndAlso _items.Count > 0 Then
            cmbCity.SelectedIndex = SilaReligiousCitySelection.FindFirstRunIndex(_items)
        End If
    End Sub

    Private Sub SaveCity(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A blank code means no usable selection, so the user is prompted and the dialog stays
        ' open.
        Dim cityCode As String = SilaReligiousCitySelection.SelectedCode(_items, cmbCity.SelectedIndex)
        If String.IsNullOrWhiteSpace(cityCode) Then
            XtraMessageBox.Show("اختر مدينة هذا الجهاز.", "مدينة مواقيت الصلاة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            cmbCity.Focus()
            Exit Sub
        End If

        ' The runtime's current device state is changed in place and passed back, so the other
        ' device settings it holds are saved unchanged.
        Dim state As VelratoReligiousDeviceState = _runtime.DeviceState
        state.CityOverrideCode = cityCode
        _runtime.SaveDeviceSettings(state)

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        ApplyTheme()
    End Sub

    Private Sub ApplyTheme()
        ' The shared style event can still fire while the form is being torn down.
        If IsDisposed OrElse Disposing Then Exit Sub

        Dim surface As Color = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.WindowColor, Color.White)
        ' The header tint uses a weight of 0.18 in the dark theme and 0.08 in the light theme.
        Dim headerColor As Color = VelratoWorkspaceThemeHelper.Blend(surface, VelratoWorkspaceThemeHelper.PrimaryColor, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.18F, 0.08F))

        pnlHeader.Appearance.BackColor = headerColor
        pnlHeader.Appearance.Options.UseBackColor = True
        pnlHeaderText.Appearance.BackColor = headerColor
        pnlHeaderText.Appearance.Options.UseBackColor = True
        lblTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(headerColor)
        lblTitle.Appearance.Options.UseForeColor = True
        lblSubtitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(headerColor)
        lblSubtitle.Appearance.Options.UseForeColor = True

        pnlBody.Appearance.BackColor = surface
        pnlBody.Appearance.Options.UseBackColor = True
        pnlFooter.Appearance.BackColor = surface
        pnlFooter.Appearance.Options.UseBackColor = True
        lblStatus.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(surface)
        lblStatus.Appearance.Options.UseForeColor = True
    End Sub

    Private Sub Cleanup(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The style event is global, so this unhook stops ApplyTheme from running for a closed
        ' form.
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
    End Sub

End Class
