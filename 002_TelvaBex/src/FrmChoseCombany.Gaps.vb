Partial Public Class FrmChoseCombany

    ''' <summary>The connection values the selector starts from (saved, or the defaults).</summary>
    Private NotInheritable Class StartupConnectionState
        Public Defaults As SilaStartupConnectionProfile
    End Class

    ''' <summary>Writes the defaults the selector fell back to into the saved settings.</summary>
    Private NotInheritable Class StartupSettingsUpdate
        Public State As StartupConnectionState
        Public ConnectionString As String

        Public Sub Apply()
            My.Settings.server_name = SilaSettingsStore.CleanXml(State.Defaults.ServerName)
            My.Settings.name_sa = SilaSettingsStore.CleanXml(State.Defaults.UserName)
            My.Settings.pas_sa = SilaSettingsStore.CleanXml(State.Defaults.Password)
            My.Settings.Company_db = SilaSettingsStore.CleanXml(State.Defaults.CompanyDatabase)
            My.Settings.serverCn = ConnectionString
            My.Settings.CnServer = ConnectionString
        End Sub
    End Class

    ''' <summary>Reads the company registry through the same load and failure classification as show_company.</summary>
    Private Function LoadCompanyRegistryRows(connectionString As String) As SilaCompanyRegistryLoadResult
        Return SilaCompanyRegistryLoadCoordinator.Load(Function() LoadCompanyRegistryTable(connectionString),
                                                       AddressOf ClassifyCompanyRegistryFailure, Nothing)
    End Function
End Class
