''' <summary>
''' The branch-server licence facts read at company open: whether a database is a branch
''' server, and the grant deadline for the open company. No grant means no deadline, and
''' SilaBranchMode then refuses every change.
''' </summary>
Public NotInheritable Class SilaBranchLicenceRuntime

    Private Sub New()
    End Sub

    ''' <summary>True when the database holds a branch marker row with a branch; any failure reads as False.</summary>
    Public Shared Function IsBranchDatabase(ByVal connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Try
            Dim row = VelratoBranchServerStore.TryRead(connectionString)
            Return row IsNot Nothing AndAlso row.BranchID > 0
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The grant deadline of the open company (the branch copy's own company when a local copy
    ''' is active); Nothing when the company is unknown or has no grant.
    ''' </summary>
    Public Shared Function DeadlineForMarker() As DateTime?
        Dim company As String = Nothing
        Try
            company = Convert.ToString(TelvaBexModule.DataBaseName)
            If VelratoConnectionSettings.LocalCopyActive Then company = VelratoConnectionSettings.LocalCopy.CompanyDatabase
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
        If String.IsNullOrWhiteSpace(company) Then Return Nothing
        Return VelratoBranchLicence.DeadlineOf(Nothing, company)
    End Function
End Class
