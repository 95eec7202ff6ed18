' Keeps a store connector's signing secret per database server, catalog and key as a
' DPAPI-protected file, preferring a machine-wide folder and falling back to a per-user one. Save
' writes through a temporary file. Read tries whichever copies exist, newest first, using the
' protection scope that matches each folder.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaStoreSecrets
    Private Shared Function FilePath(connection As String, key As Guid) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "SILA", "StoreConnector", FileName(connection, key))
    End Function

    ''' <summary>
    ''' Server and catalog names are lowercased before hashing, so connection strings that differ
    ''' only in letter case share one file. The hex hash plus .bin becomes the file name.
    ''' </summary>
    Private Shared Function FileName(connection As String, key As Guid) As String
        Dim parts = New SqlClient.SqlConnectionStringBuilder(connection)
        Return BitConverter.ToString(VelratoStoreImages.Hash(Encoding.UTF8.GetBytes(
            parts.DataSource.ToLowerInvariant() & "|" & parts.InitialCatalog.ToLowerInvariant() & "|" & key.ToString()))).Replace("-", "") & ".bin"
    End Function

    Private Shared Function LegacyPath(connection As String, key As Guid) As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "SILA", "StoreConnector", FileName(connection, key))
    End Function

    Public Shared Sub Save(connection As String, key As Guid, secret As String)
        If String.IsNullOrWhiteSpace(secret) OrElse secret.Length < 32 Then _
            Throw New InvalidOperationException("مفتاح التوقيع غير صالح")
        Try
            ' The key's bytes serve as extra entropy, so Read needs the same key. If the shared
            ' folder refuses access, the secret is saved under the user's local folder with
            ' CurrentUser scope instead.
            Write(FilePath(connection, key), ProtectedData.Protect(Encoding.UTF8.GetBytes(secret), key.ToByteArray(), DataProtectionScope.LocalMachine))
        Catch ex As UnauthorizedAccessException
            Write(LegacyPath(connection, key), ProtectedData.Protect(Encoding.UTF8.GetBytes(secret), key.ToByteArray(), DataProtectionScope.CurrentUser))
        End Try
    End Sub

    Private Shared Sub Write(destination As String, bytes As Byte())
        Directory.CreateDirectory(Path.GetDirectoryName(destination))
        ' The bytes go to a uniquely named temporary file first, which then replaces or becomes
        ' the destination, so the destination never holds a partly written secret.
        Dim temporary = destination & "." & Guid.NewGuid().ToString("N") & ".tmp"
        File.WriteAllBytes(temporary, bytes)
        If File.Exists(destination) Then File.Replace(temporary, destination, Nothing) Else File.Move(temporary, destination)
    End Sub

    Public Shared Function Exists(connection As String, key As Guid) As Boolean
        Return File.Exists(FilePath(connection, key)) OrElse File.Exists(LegacyPath(connection, key))
    End Function

    Public Shared Function Read(connection As String, key As Guid) As String
        Dim machineFile = FilePath(connection, key)
        Dim userFile = LegacyPath(connection, key)
        Dim locations =
            {New With {.File = machineFile, .Scope = DataProtectionScope.LocalMachine},
             New With {.File = userFile, .Scope = DataProtectionScope.CurrentUser}}
        ' A file that fails to decrypt, such as one protected for a different user, is skipped and
        ' the older copy is tried. When none succeeds, STORE_SECRET_MISSING is thrown.
        For Each location In locations.Where(Function(item) File.Exists(item.File)).OrderByDescending(Function(item) File.GetLastWriteTimeUtc(item.File)).ToArray()
            Try
                Return Encoding.UTF8.GetString(
                    ProtectedData.Unprotect(File.ReadAllBytes(location.File), key.ToByteArray(), location.Scope))
            Catch ex As CryptographicException
            End Try
        Next
        Throw New InvalidOperationException("STORE_SECRET_MISSING")
    End Function
End Class
