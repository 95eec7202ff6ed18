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
    ''' database over the company connection, as a refresh of a copy that is not there yet. The
    ''' local engine is reached with the wizard's own sign-in.
    ''' </summary>
    Public Shared Function FetchCopy(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal branchId As Long, ByVal branchName As String, ByVal database As String,
            ByVal loginName As String, ByVal loginPassword As String,
            ByVal progress As Action(Of String)) As VelratoBranchRemoteCopyResult
        Dim profile As New SilaBranchLocalProfile() With {
            .CompanyDatabase = companyDatabase, .Server = New SqlConnectionStringBuilder(serverConnectionString).DataSource,
            .Database = database, .BranchID = CInt(branchId), .BranchName = branchName, .IsServerPc = True,
            .Login = loginName, .LoginPassword = loginPassword,
            .RestoreConnectionString = serverConnectionString}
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

    ''' <summary>
    ''' Registers the branch at the company this program has open: the branch's link login is
    ''' created (or given a new password) on the company's engine and its secret kept in the
    ''' company database for the link. False when the company refused it.
    ''' </summary>
    Public Shared Function RegisterBranchLogin(ByVal serverConnectionString As String, ByVal companyDatabase As String,
            ByVal branchId As Long, ByVal branchName As String, ByVal progress As Action(Of String)) As Boolean
        Dim companyCs = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Say(progress, "يُسجَّل الفرع «" & branchName & "» في الشركة…")
        Try
            Using m = New SqlConnection(MasterConnection(companyCs))
                m.Open()
                ApplyLinkLogin(m, DatabaseConnection(companyCs, companyDatabase), LinkLoginName(companyDatabase, branchId),
                               VelratoBranchServerMachine.NewPassword(24))
            End Using
            Return True
        Catch ex As SqlException
            Trace.WriteLine("SILA_BRANCH_LINK_LOGIN_PENDING " & SqlNumbers(ex))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the link to the company (its engine, database, the branch's link login and secret)
    ''' into the local copy, then lets <paramref name="adopt"/> save it and register the branch.
    ''' Without a registered login, or when the link cannot be written, the result is failed.
    ''' </summary>
    Public Shared Function SignInAndLink(ByVal branchId As Long, ByVal branchName As String, ByVal registered As Boolean,
            ByVal branchConnectionString As String, ByVal profile As SilaBranchLocalProfile, ByVal companyDatabase As String,
            ByVal writeLink As Boolean, ByVal referenceUtc As Date,
            ByVal adopt As Func(Of String, SilaBranchCompanyLinkResult), ByVal progress As Action(Of String)) As SilaBranchCompanyLinkResult
        If Not registered Then Return New SilaBranchCompanyLinkResult With {.Line = SilaBranchCompanyLink.FailedLine}
        Try
            If writeLink Then
                Dim companyCs = TelvaBexModule.OBJ.SQLconn.ConnectionString
                Dim login = LinkLoginName(companyDatabase, branchId)
                Dim secret As Object, engine As String
                Using c = New SqlConnection(DatabaseConnection(companyCs, companyDatabase))
                    c.Open()
                    secret = Scalar(c, "SELECT LoginPassword FROM dbo.TblSilaBranchLinkSecret WHERE LoginName=@l", "@l", login)
                End Using
                If secret Is Nothing Then Return New SilaBranchCompanyLinkResult With {.Line = SilaBranchCompanyLink.FailedLine}
                Using m = New SqlConnection(MasterConnection(companyCs))
                    m.Open()
                    engine = NetworkEngineName(m)
                End Using
                Using b = New SqlConnection(branchConnectionString)
                    b.Open()
                    Exec(b, VelratoBranchServerStore.EnsureLinkColumnsSql)
                    Exec(b, "UPDATE dbo.TblVelratoBranchServer SET CompanyEngine=@e,CompanyDatabase=@d,CompanyLogin=@l,CompanyPassword=@p WHERE Id=1",
                         "@e", engine, "@d", companyDatabase, "@l", login, "@p", CStr(secret))
                End Using
            End If
            Say(progress, "يُربط الفرع «" & branchName & "» بالشركة…")
            Return adopt(branchConnectionString)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_LINK_PENDING " & ex.GetType().Name)
            Return New SilaBranchCompanyLinkResult With {.Line = SilaBranchCompanyLink.FailedLine}
        End Try
    End Function

End Class
