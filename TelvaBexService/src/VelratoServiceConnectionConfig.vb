Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Everything the service needs to reach the SQL server - the operator's
''' answers from the setup and preferences dialogs. The one file, written
''' only by the service, is protected for the whole machine.
''' </summary>
<DataContract()>
Public NotInheritable Class VelratoServiceConnectionConfig

    ''' <summary>Machine-wide protection entropy.</summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoService|connection|v1")

    ''' <summary>Marks the values as the applied defaults rather than operator input.</summary>
    Public Property IsDefault As Boolean

    Public Shared Function Defaults() As VelratoServiceConnectionConfig
        ' IsDefault is not a DataMember, so it is never written to the file. Only this method's
        ' result reads True; a configuration read back by Load always reads False.
        Return New VelratoServiceConnectionConfig() With {
            .ServerName = Environment.MachineName,
            .UserName = "sa",
            .Password = "YOUR_SA_PASSWORD",
            .RegistryDatabase = "A_TelvaBex",
            .IsDefault = True
        }
    End Function

    ''' <summary>
    ''' The stored configuration, else the applied defaults - never a blank
    ''' the operator would have to type.
    ''' </summary>
    Public Shared Function Load() As VelratoServiceConnectionConfig
        Try
            If File.Exists(VelratoServicePaths.ConfigFile) Then
                ' LocalMachine scope lets any account on this machine decrypt the file, but
                ' another machine cannot. Entropy must match the value Save used, and any failure
                ' here drops into the Catch.
                Dim Plain As Byte() = ProtectedData.Unprotect(File.ReadAllBytes(VelratoServicePaths.ConfigFile), Entropy, DataProtectionScope.LocalMachine)
                Using Stream As New MemoryStream(Plain)
                    Dim Loaded = TryCast(New DataContractJsonSerializer(GetType(VelratoServiceConnectionConfig)).ReadObject(Stream), VelratoServiceConnectionConfig)
                    ' A file that decodes but has a blank ServerName counts as no configuration
                    ' and yields the defaults.
                    If Loaded IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Loaded.ServerName) Then Return Loaded
                End Using
            End If
        Catch
            'A corrupt or unreadable file falls back to the defaults; the next save rewrites it.
        End Try

        Return Defaults()
    End Function

    ''' <summary>Write atomically, protect, and maintain the BranchOnly mark.</summary>
    Public Sub Save()
        Directory.CreateDirectory(VelratoServicePaths.Root)
        ' Stamped before serializing so the time is inside the written file.
        SavedUtc = DateTime.UtcNow

        Dim Plain As Byte()
        Using Stream As New MemoryStream
            Dim Serializer As New DataContractJsonSerializer(GetType(VelratoServiceConnectionConfig))
            Serializer.WriteObject(Stream, Me)
            Plain = Stream.ToArray
        End Using

        ' The temporary file sits beside the target so the replace or move stays on one volume. A
        ' failure before that step leaves the previous file untouched, and a leftover .tmp is
        ' simply overwritten next time.
        Dim Temporary = VelratoServicePaths.ConfigFile & ".tmp"
        File.WriteAllBytes(Temporary, ProtectedData.Protect(Plain, Entropy, DataProtectionScope.LocalMachine))
        ' File.Replace needs an existing destination and File.Move fails on one, hence the branch.
        If File.Exists(VelratoServicePaths.ConfigFile) Then
            File.Replace(Temporary, VelratoServicePaths.ConfigFile, Nothing)
        Else
            File.Move(Temporary, VelratoServicePaths.ConfigFile)
        End If

        ' The mark is updated only after the file is in place; any earlier exception leaves it as
        ' it was.
        VelratoServicePaths.SetBranchOnlyMark(BranchOnly)
    End Sub

    ''' <summary>
    ''' The credential and timeout portion held by every builder: server, and
    ''' either integrated security (no user) or SQL authentication (user and a
    ''' possibly empty password).
    ''' </summary>
    Private Function ServerBuilder() As SqlClient.SqlConnectionStringBuilder
        ' ConnectTimeout is 20 seconds for every connection string built from this configuration.
        Dim Builder As New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = ServerName,
            .ConnectTimeout = 20,
            .ApplicationName = "VelratoService"
        }
        'A valid TCP port is appended to the server name and TCP/IP is
        'selected outright; anything that is not a usable port leaves the
        'server name alone.
        Dim Port As Integer
        ' For example, "SRV\SQL" with AccessPort "1433" becomes "SRV\SQL,1433". Values such as
        ' "0", "70000" or "abc" leave "SRV\SQL" as it is.
        If Not String.IsNullOrWhiteSpace(AccessPort) AndAlso
           Integer.TryParse(AccessPort, Port) AndAlso Port > 0 AndAlso Port < 65536 Then
            Builder.DataSource = ServerName & "," & Port.ToString(Globalization.CultureInfo.InvariantCulture)
            ' DBMSSOCN is the TCP/IP network library.
            ' Mono's SqlClient speaks TCP only and has no NetworkLibrary (it throws NotImplementedException).
            Try : Builder.NetworkLibrary = "DBMSSOCN" : Catch ex As NotImplementedException : End Try
        End If
        ' A blank UserName ignores Password entirely. Otherwise an empty Password is sent as
        ' given.
        If String.IsNullOrWhiteSpace(UserName) Then
            Builder.IntegratedSecurity = True
        Else
            Builder.UserID = UserName
            Builder.Password = Password
        End If
        Return Builder
    End Function

    Public Function RegistryConnectionString() As String
        Dim Builder = ServerBuilder()
        Builder.InitialCatalog = RegistryDatabase
        Return Builder.ConnectionString
    End Function

    Public Function CompanyConnectionString(database As String) As String
        Dim Builder = ServerBuilder()
        ' The builder quotes the value, so a name containing ';' stays one catalog name rather
        ' than adding keywords.
        Builder.InitialCatalog = database
        Return Builder.ConnectionString
    End Function

    Public Function MasterConnectionString() As String
        Dim Builder = ServerBuilder()
        Builder.InitialCatalog = "master"
        Return Builder.ConnectionString
    End Function

    ''' <summary>The server's BakUps folder, under the same strip every consumer of the sharing path applies.</summary>
    Public Function BackupFolder(installRoot As String) As String
        If String.IsNullOrWhiteSpace(SharingPath) Then Return Path.Combine(installRoot, "BakUps")
        ' The removal is case-sensitive and strips every "\DATA" in the path. For example,
        ' "\\SRV\Share\DATA" gives "\\SRV\Share\BakUps", while "\\SRV\Share\data" gives
        ' "\\SRV\Share\data\BakUps".
        Return Path.Combine(SharingPath.Replace("\DATA", String.Empty), "BakUps")
    End Function

    <DataMember> Public Property ServerName As String = String.Empty
    <DataMember> Public Property UserName As String = String.Empty
    <DataMember> Public Property Password As String = String.Empty
    <DataMember> Public Property RegistryDatabase As String = String.Empty
    <DataMember> Public Property AccessPort As String = String.Empty
    <DataMember> Public Property SharingPath As String = String.Empty
    <DataMember> Public Property DefaultCompany As String = String.Empty
    <DataMember> Public Property ConfiguredBy As String = String.Empty
    <DataMember> Public Property NoOffsite As Boolean
    <DataMember> Public Property BranchOnly As Boolean
    <DataMember> Public Property SavedUtc As DateTime = DateTime.UtcNow

End Class
