Partial Public NotInheritable Class VelratoBranchSync

    ''' <summary>Documents of the branch copy not yet settled with the company, and how many of them wait in the cloud; -1 when the copy can't be read.</summary>
    Public Shared Function PendingCount(profile As SilaBranchLocalProfile, ByRef inCloudCount As Long) As Long
        If profile Is Nothing Then Return -1
        Try
            Dim counts = SilaBranchOutbox.ReadCounts(profile.ConnectionString(15))
            inCloudCount = counts.InCloud
            Return counts.Unsettled
        Catch ex As Exception
            Trace.TraceWarning("SILA_BRANCH_PENDING READ_FAILED " & ex.GetType().Name)
            Return -1
        End Try
    End Function
End Class
