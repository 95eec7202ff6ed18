''' <summary>
''' Merges company settings with per-device state into the settings that actually apply. Null inputs
''' are replaced by default instances. Each notification kind is on only when the company enables it
''' and the device does not mute it, and sound needs both company and device to allow it.
''' PanelEnabled comes from the company alone.
''' </summary>
Public NotInheritable Class SilaReligiousSettingsResolver
    Private Sub New()
    End Sub

    Public Shared Function Resolve(company As SilaReligiousCompanySettings,
                                   device As VelratoReligiousDeviceState,
                                   supportedCityCodes As IEnumerable(Of String)) As SilaReligiousEffectiveSettings
        company = If(company, New SilaReligiousCompanySettings())
        device = If(device, New VelratoReligiousDeviceState())

        ' Blank supported codes are dropped, the rest are trimmed, and lookups ignore case.
        Dim supported = New HashSet(Of String)((If(supportedCityCodes, Enumerable.Empty(Of String)())).
            Where(Function(item) Not String.IsNullOrWhiteSpace(item)).
            Select(Function(item) item.Trim()),
            StringComparer.OrdinalIgnoreCase)

        ' The city comes only from the device override and only when its trimmed value is
        ' supported; the company CityCode is never used here. For example, an override of " ABC "
        ' with supported {"abc"} gives "ABC", while an unsupported or blank override gives
        ' Nothing.
        Dim cityCode As String = Nothing
        If Not String.IsNullOrWhiteSpace(device.CityOverrideCode) AndAlso
           supported.Contains(device.CityOverrideCode.Trim()) Then
            cityCode = device.CityOverrideCode.Trim()
        End If

        Return New SilaReligiousEffectiveSettings With {
            .PanelEnabled = company.PanelEnabled,
            .CityCode = cityCode,
            .PrayerNotifications = (company.PrayerNotifications AndAlso Not device.MutePrayerNotifications),
            .DailyContentNotifications = (company.DailyContentNotifications AndAlso Not device.MuteDailyContentNotifications),
            .OccasionNotifications = (company.OccasionNotifications AndAlso Not device.MuteOccasionNotifications),
            .NotificationSound = (company.NotificationSound AndAlso device.SoundEnabled)
        }
    End Function
End Class
