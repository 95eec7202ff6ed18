Imports System.Data.SqlClient
Imports System.Threading

' The steps of the offline setup wizard that run on this machine's engine.
Partial Public NotInheritable Class SilaBranchSeedService

    ''' <summary>
    ''' Seeds the local copy from a backup file given to the wizard. The file itself is not
    ''' touched: a staged copy is restored and removed afterwards. A backup of another branch is
    ''' reported as not done.
    ''' </summary>
    Public Shared Function SeedFromBackup(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal database As String, ByVal loginName As String, ByVal loginPassword As String,
            ByVal branchId As Long, ByVal branchName As String, ByVal backupPath As String,
            ByVal progress As Action(Of String)) As SilaBranchSeedResult
        Dim staged As String = backupPath
        Try
            staged = StageBackupForServer(serverConnectionString, backupPath)
            Dim result = Seed(New SilaBranchSeedOptions() With {
                .ServerConnectionString = serverConnectionString, .BackupPath = staged,
                .TargetDatabase = database, .RegistryDatabase = companyDatabase,
                .LoginName = loginName, .LoginPassword = loginPassword,
                .ProgramVersion = VelratoBranchRemoteCopy.ProgramVersionProvider(), .Progress = progress})
            If result.Ok AndAlso result.Row IsNot Nothing AndAlso result.Row.BranchID <> branchId Then
                result.Ok = False
                result.Message = OtherBranchSentence(result.Row.BranchName)
            End If
            Return result
        Finally
            RemoveStagedBackup(staged, backupPath)
        End Try
    End Function

    ''' <summary>True while a database of the old copy's name is still on the engine, so a new copy
    ''' cannot take its place.</summary>
    Public Shared Function Unlink(ByVal serverConnectionString As String, ByVal database As String,
            ByVal progress As Action(Of String)) As Boolean
        Using m = New SqlConnection(MasterConnection(serverConnectionString))
            m.Open()
            Say(progress, "يُتأكد من إزالة النسخة القديمة…")
            Return Scalar(m, "SELECT DB_ID(@d)", "@d", database) IsNot Nothing
        End Using
    End Function

    ''' <summary>Grants the identity of «خدمات سيلا» its access to this machine's engine.</summary>
    Public Shared Function GrantServices(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal grant As Func(Of String, Boolean)) As Boolean
        Return grant(MasterConnection(serverConnectionString))
    End Function

    ''' <summary>
    ''' Fetches the branch's first copy from the company this program has open into the local
    ''' database over the company connection, as a refresh of a copy that is not there yet.
    ''' </summary>
    Public Shared Function FetchCopy(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal branchId As Long, ByVal branchName As String, ByVal database As String,
            ByVal progress As Action(Of String)) As VelratoBranchRemoteCopyResult
        Dim profile As New SilaBranchLocalProfile() With {
            .CompanyDatabase = companyDatabase, .Server = New SqlConnectionStringBuilder(serverConnectionString).DataSource,
            .Database = database, .BranchID = CInt(branchId), .BranchName = branchName, .IsServerPc = True}
        Return VelratoBranchRemoteCopy.PullAndRefresh(TelvaBexModule.OBJ.SQLconn.ConnectionString, profile,
            New Progress(Of String)(Sub(text) Say(progress, text)), CancellationToken.None)
    End Function

    ''' <summary>
    ''' Registers this machine with the cloud for the branch, so its local copy can be refreshed
    ''' from there. Empty when done, otherwise the line that tells why not.
    ''' </summary>
    Public Shared Function RegisterServerMachine(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal branchId As Long, ByVal progress As Action(Of String)) As String
        Say(progress, "يُسجَّل هذا الجهاز لتحديث النسخة من السحابة…")
        Try
            VelratoBranchRemoteCopy.CloudDeviceRegistrar.Invoke(companyDatabase, branchId, CancellationToken.None)
            Return String.Empty
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return VelratoBranchRemoteCopy.CloudRegisterLine(ex)
        End Try
    End Function

    ''' <summary>
    ''' Checks that the local copy can take its database name on this engine: True when a
    ''' database of that name exists that is not a branch copy, which stops the setup.
    ''' </summary>
    Public Shared Function PrepareSeedDoor(ByVal serverConnectionString As String, ByVal database As String,
            ByVal progress As Action(Of String)) As Boolean
        Using m = New SqlConnection(MasterConnection(serverConnectionString))
            m.Open()
            Say(progress, "يُفحص اسم النسخة المحلية على هذا الجهاز…")
            If Scalar(m, "SELECT DB_ID(@d)", "@d", database) Is Nothing Then Return False
            Return Scalar(m, "SELECT OBJECT_ID(QUOTENAME(@d)+N'.dbo.TblSilaBranchServer',N'U')", "@d", database) Is Nothing
        End Using
    End Function

End Class
