''' <summary>
''' Reads the branch copy already on a machine's engine and judges whether it belongs to the
''' company this program has open.
''' </summary>
Public NotInheritable Class SilaBranchServerCopy

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The branch row of the local copy named <paramref name="localDatabase"/> (any branch copy on
    ''' the engine when it is empty), or Nothing when the engine holds none. For a copy found, the
    ''' verdict compares its company mark with the company's (or the saved mark); without a copy
    ''' the verdict stays as given.
    ''' </summary>
    Public Shared Function Prepare(ByRef verdict As SilaBranchBinding.Verdict, serverConnectionString As String,
                                   openDatabase As String, localDatabase As String, companyDatabase As String,
                                   companyConnection As String, savedMark As Guid?, source As OnlineSource,
                                   progress As Action(Of String)) As VelratoBranchServerRow
        SilaBranchSeedService.Say(progress, "تُقرأ النسخة المحلية على هذا الجهاز…")
        Dim database As String = Nothing
        Dim row = SilaBranchSeedService.FindBranchDatabase(serverConnectionString, database, localDatabase)
        If row Is Nothing Then Return Nothing
        If String.IsNullOrWhiteSpace(companyConnection) Then companyConnection = source.CompanyConnection()
        verdict = SilaBranchBinding.Judge("check", If(String.IsNullOrWhiteSpace(companyDatabase), openDatabase, companyDatabase),
                                          SilaBranchSeedService.DatabaseConnection(serverConnectionString, database),
                                          companyConnection, savedMark).Verdict
        Return row
    End Function

End Class
