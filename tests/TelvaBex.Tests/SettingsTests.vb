' Checks that a saved user setting persists: one settings instance saves a path made unique by a
' GUID, and a second instance created by reflection must read the same value.
Imports System.Configuration

Public Class SettingsTests
    <Fact>
    Public Sub SavedSettingIsReadBackByANewSettingsInstance()
        Dim settingsType = GetType(TelvaBex.VelratoPatientAge).Assembly.GetType("TelvaBex.My.MySettings", True)
        Dim first = CType(Activator.CreateInstance(settingsType, True), ApplicationSettingsBase)
        Dim path = "share-" & Guid.NewGuid().ToString("N")
        first("SharingPath") = path
        first.Save()
        Dim second = CType(Activator.CreateInstance(settingsType, True), ApplicationSettingsBase)
        Assert.Equal(path, CStr(second("SharingPath")))
    End Sub
End Class
