' The gate before offline work stops on this machine.
Partial Public NotInheritable Class VelratoBranchServerMachine

    ' True when every branch document has reached the company (a local copy that no longer
    ' exists, SQL error 4060, counts as nothing left); otherwise False with the sentence to show.
    Friend Shared Function StopOfflineGate(companyDatabase As String) As Tuple(Of Boolean, String)
        Try
            Dim safety As VelratoBranchRefreshSafety = SilaBranchSeedService.ReadRefreshSafety(VelratoBranchProfileStore.TryLoad(companyDatabase).ConnectionString(15))
            Return Tuple.Create(safety.Safe, If(safety.Sentence, String.Empty))
        Catch exSql As SqlClient.SqlException When exSql.Number = 4060
            Return Tuple.Create(True, String.Empty)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Tuple.Create(False, "تعذر التأكد من أن كل مستندات الفرع وصلت إلى الشركة. شغّل النسخة المحلية وأرسل ما بقي ثم أعد المحاولة.")
        End Try
    End Function

    ' Stops offline work of the branch on this machine: its local copy entry leaves the company's
    ' registry, this machine's profile is removed and «خدمات سيلا» is configured again so it no
    ' longer refreshes the copy (its outcome is read by RemoveBackgroundTask). The local
    ' database stays on disk. False when nothing is stored for the company or the entry or
    ' profile could not be removed.
    Friend Shared Function StopOffline(companyDatabase As String, removeRegistry As Func(Of String, Integer, Integer),
                                       removeProfile As Action(Of String), reconfigureService As Func(Of Integer)) As Boolean
        Dim profile = VelratoBranchProfileStore.TryLoad(companyDatabase)
        If profile Is Nothing Then Return False
        Try
            removeRegistry(TelvaBexModule.OBJ.SQLconn.ConnectionString, profile.BranchID)
            removeProfile(companyDatabase)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch offline stop: " & ex.GetType().Name)
            Return False
        End Try
        Try
            _serviceReconfigured = reconfigureService()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch offline stop, service: " & ex.GetType().Name)
            _serviceReconfigured = -1
        End Try
        Return True
    End Function

    ' The outcome of configuring «خدمات سيلا» again in the last StopOffline: 0 when the service
    ' dropped the copy's background refresh (or is not installed), otherwise the installer's code
    ' (-1 when it could not run), so the user is told to configure the service by hand.
    Private Shared _serviceReconfigured As Integer

    Friend Shared Function RemoveBackgroundTask() As Integer
        Dim code = _serviceReconfigured
        _serviceReconfigured = 0
        Return code
    End Function

End Class
