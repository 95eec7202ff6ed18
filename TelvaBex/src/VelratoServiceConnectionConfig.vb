' Holds the service's SQL Server connection settings and keeps them on disk as DataContract JSON
' encrypted with DPAPI at machine scope. Load decrypts and parses VelratoServicePaths.ConfigFile
' and falls back to Defaults on any failure. Save does the reverse, swaps the file in whole, and
' then mirrors BranchOnly into the plain mark file. The connection-string methods all start from
' one shared builder and differ only in the catalog they name.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' إعدادات اتصال الخدمة بقاعدة بيانات سيلا، محفوظة في ملف مشفّر يكتبه البرنامج.
''' </summary>
<DataContract>
Public NotInheritable Class VelratoServiceConnectionConfig
    ''' <summary>
    ''' Deserialization does not run these initializers, so a member missing from an older file
    ''' comes back as Nothing, not String.Empty.
    ''' </summary>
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
    <DataMember> Public Property SavedUtc As Date = Date.UtcNow
    ' غير مكتوب في الملف: يعرف البرنامج أن هذا ملف افتراضي لم يُحفظ بعد.
    Public Property IsDefault As Boolean

    ''' <summary>
    ''' These bytes are passed to both Protect and Unprotect, so any change to them makes existing
    ''' files undecryptable, and Load then returns Defaults.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoService|connection|v1")

    ''' <summary>
    ''' IsDefault marks the result as never saved, and every member not set here keeps its empty or
    ''' False initial value.
    ''' </summary>
    Public Shared Function Defaults() As VelratoServiceConnectionConfig
        Return New VelratoServiceConnectionConfig With {
            .ServerName = Environment.MachineName,
            .UserName = "sa",
            .Password = "<sa-password>",
            .RegistryDatabase = "A_TelvaBex",
            .IsDefault = True}
    End Function

    Public Shared Function Load() As VelratoServiceConnectionConfig
        Try
            If File.Exists(VelratoServicePaths.ConfigFile) Then
                ' LocalMachine scope lets any account on this machine decrypt the file, while a
                ' copy taken from another machine throws here and ends in Defaults.
                Dim data = ProtectedData.Unprotect(File.ReadAllBytes(VelratoServicePaths.ConfigFile),
                                                    Entropy, DataProtectionScope.LocalMachine)
                Using stream As New MemoryStream(data)
                    Dim config = TryCast(New DataContractJsonSerializer(GetType(VelratoServiceConnectionConfig)).ReadObject(stream),
                                         VelratoServiceConnectionConfig)
                    ' A parsed config with a blank ServerName counts as unusable and also falls
                    ' through to Defaults.
                    If config IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(config.ServerName) Then Return config
                End Using
            End If
        Catch
        End Try
        Return Defaults()
    End Function

    Public Sub Save()
        Directory.CreateDirectory(VelratoServicePaths.Root)
        SavedUtc = Date.UtcNow
        Dim json As Byte()
        Using stream As New MemoryStream()
            Call New DataContractJsonSerializer(GetType(VelratoServiceConnectionConfig)).WriteObject(stream, Me)
            json = stream.ToArray()
        End Using
        ' The full encrypted payload goes to a side file first, so the live file is only swapped
        ' whole and never left half written; File.Replace needs an existing target, hence the Move
        ' branch on a first save.
        Dim temp As String = VelratoServicePaths.ConfigFile & ".tmp"
        File.WriteAllBytes(temp, ProtectedData.Protect(json, Entropy, DataProtectionScope.LocalMachine))
        If File.Exists(VelratoServicePaths.ConfigFile) Then
            File.Replace(temp, VelratoServicePaths.ConfigFile, Nothing)
        Else
            File.Move(temp, VelratoServicePaths.ConfigFile)
        End If
        ' This runs only after the config file is in place, so the mark reflects what was just
        ' saved and BranchOnlyMarked can answer without decrypting anything.
        VelratoServicePaths.SetBranchOnlyMark(BranchOnly)
    End Sub

    Private Function ServerBuilder() As SqlConnectionStringBuilder
        Dim builder As New SqlConnectionStringBuilder() With {
            .DataSource = ServerName,
            .ConnectTimeout = 20,
            .ApplicationName = "VelratoService"}
        Dim port As Integer
        ' Only a numeric port from 1 to 65535 is used: for ServerName SRV and AccessPort 1433 the
        ' data source becomes SRV,1433, while a port of abc or 0 leaves plain SRV.
        If Not String.IsNullOrWhiteSpace(AccessPort) AndAlso Integer.TryParse(AccessPort, port) AndAlso
           port > 0 AndAlso port < 65536 Then
            builder.DataSource = ServerName & "," & port.ToString(Globalization.CultureInfo.InvariantCulture)
            ' Mono's SqlClient speaks TCP only and has no NetworkLibrary (it throws NotImplementedException).
            Try : builder.NetworkLibrary = "DBMSSOCN" : Catch ex As NotImplementedException : End Try
        End If
        ' A blank UserName switches to Windows authentication, and Password is then not placed in
        ' the string.
        If String.IsNullOrWhiteSpace(UserName) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = UserName
            builder.Password = Password
        End If
        Return builder
    End Function

    Public Function RegistryConnectionString() As String
        ' Each call builds a fresh builder, so setting InitialCatalog here never leaks into the
        ' other connection strings.
        Dim builder = ServerBuilder()
        builder.InitialCatalog = RegistryDatabase
        Return builder.ConnectionString
    End Function

    Public Function CompanyConnectionString(database As String) As String
        Dim builder = ServerBuilder()
        builder.InitialCatalog = database
        Return builder.ConnectionString
    End Function

    Public Function MasterConnectionString() As String
        Dim builder = ServerBuilder()
        builder.InitialCatalog = "master"
        Return builder.ConnectionString
    End Function

    Public Function BackupFolder(installRoot As String) As String
        If String.IsNullOrWhiteSpace(SharingPath) Then Return Path.Combine(installRoot, "BakUps")
        ' "\\srv\Share\DATA" gives "\\srv\Share\BakUps".
        Return Path.Combine(WithoutDataFolder(SharingPath), "BakUps")
    End Function

    ''' <summary>
    ''' Every case-sensitive "\DATA" folder is removed from a sharing path to reach the install root;
    ''' a folder whose name only begins with DATA stays whole.
    ''' </summary>
    Public Shared Function WithoutDataFolder(sharingPath As String) As String
        ' The lookahead keeps the following backslash, so \\srv\Share\DATA\Files becomes
        ' \\srv\Share\Files.
        Return Regex.Replace(sharingPath, "\\DATA(?=\\|$)", String.Empty)
    End Function

End Class
