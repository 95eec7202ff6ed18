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

End Class
