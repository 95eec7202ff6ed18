' Reads the company's signing key pair and its active desktop devices with plain SQL, probing for
' tables and columns first so older schemas still give a result. It also holds the file-level
' helpers for the snapshot: resolving the company registry name, finding the backup folder the SQL
' Server instance reports, testing that a folder is writable, and removing the unencrypted backup
' file. Every member is Shared and the constructor is private, so the type is never instantiated.
' ReadCompanyKeys turns database errors into False, while ReadDevices lets them propagate to its
' caller.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization

''' <summary>
''' Makes the mailbox snapshot of the branch database and reads the company keys and
''' devices it needs.
''' </summary>
Public NotInheritable Class VelratoBranchMailboxSnapshotMaker

    ''' <summary>
    ''' File name used for the unencrypted backup, before encryption produces the cipher file.
    ''' </summary>
    Public Const PlainFileName As String = "VelratoMailboxSnapshot.bak"

    ''' <summary>
    ''' Private so the type is used only through its Shared members.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' The public and private key pair, read from the company's sila_web.DesktopOfflineKey.
    ''' False + empty strings when the table is missing or the pair is not stored.
    ''' </summary>
    Friend Shared Function ReadCompanyKeys(companyConnectionString As String,
                                           ByRef publicKey As String,
                                           ByRef privateKey As String) As Boolean
        ' Both outputs are cleared first, so the early False returns and the caught exceptions
        ' leave them empty.
        publicKey = String.Empty
        privateKey = String.Empty
        Try
            Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(companyConnectionString)
                connection.Open()
                ' When the table is absent the IF skips the SELECT, no row is returned, and the
                ' Read test below yields False instead of an error.
                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(
                    "IF OBJECT_ID(N'sila_web.DesktopOfflineKey',N'U') IS NOT NULL " &
                    "SELECT PublicKey,PrivateKey FROM sila_web.DesktopOfflineKey WHERE Id=1",
                    connection) With {.CommandTimeout = 30}
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        ' Only the row with Id=1 counts, and a NULL in either column means the
                        ' pair is not stored.
                        If Not reader.Read() OrElse reader.IsDBNull(0) OrElse reader.IsDBNull(1) Then
                            Return False
                        End If
                        publicKey = Convert.ToString(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture)
                        privateKey = Convert.ToString(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture)
                    End Using
                End Using
            End Using
            ' A stored empty string is treated the same as a missing key.
            Return publicKey <> String.Empty AndAlso privateKey <> String.Empty
        Catch ex As SqlClient.SqlException
            Return False
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Active desktop devices with signing keys in the company's sila_web.PosDevice, plus
    ''' the branch of the device's user from dbo.TblUser. DeviceName and BranchID are read
    ''' only when the columns exist, so an older company database still lists devices.
    ''' </summary>
    Friend Shared Function ReadDevices(companyConnectionString As String) As List(Of VelratoBranchMailboxDeviceRow)
        ' No exceptions are caught here, so a failed open or query propagates, unlike
        ' ReadCompanyKeys.
        Dim devices As List(Of VelratoBranchMailboxDeviceRow) = New List(Of VelratoBranchMailboxDeviceRow)()
        Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(companyConnectionString)
            connection.Open()
            Dim hasName As Boolean
            Dim hasBranchId As Boolean
            ' One row of three 0/1 flags: the table with its Kind, SignKey and Released columns,
            ' then the optional DeviceName, then dbo.TblUser.BranchID.
            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'sila_web.PosDevice',N'U') IS NULL OR " &
                "COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NULL OR " &
                "COL_LENGTH(N'sila_web.PosDevice',N'SignKey') IS NULL OR " &
                "COL_LENGTH(N'sila_web.PosDevice',N'Released') IS NULL " &
                "THEN 0 ELSE 1 END," &
                "CASE WHEN COL_LENGTH(N'sila_web.PosDevice',N'DeviceName') IS NULL THEN 0 ELSE 1 END," &
                "CASE WHEN COL_LENGTH(N'dbo.TblUser',N'BranchID') IS NULL THEN 0 ELSE 1 END",
                connection) With {.CommandTimeout = 30}
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' Without the required table and columns the result is an empty list rather
                    ' than an error.
                    If Not reader.Read() OrElse Convert.ToInt32(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture) = 0 Then
                        Return devices
                    End If
                    hasName = Convert.ToInt32(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture) = 1
                    hasBranchId = Convert.ToInt32(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
            ' Missing optional columns are replaced by constants, so the name and branch always
            ' sit at reader positions 3 and 4. Names are cut to 60 characters.
            Dim nameSelect As String = If(hasName, "ISNULL(CONVERT(nvarchar(60),d.DeviceName),N'')", "N''")
            Dim branchSelect As String = If(hasBranchId, "ISNULL(CONVERT(bigint,u.BranchID),0)", "CONVERT(bigint,0)")
            ' The LEFT JOIN keeps devices whose UserNo has no TblUser row. Their BranchID is NULL
            ' and becomes 0 through ISNULL.
            Dim join As String = If(hasBranchId, "LEFT JOIN dbo.TblUser u ON u.UserNo=d.UserNo ", String.Empty)
            ' Keeps desktop devices whose Released is NULL or 0 and whose SignKey is non-empty,
            ' ordered by DeviceCode.
            Dim statement As String = "SELECT CONVERT(varchar(36),d.DeviceKey),CONVERT(int,d.DeviceCode)," &
                                      "CONVERT(nvarchar(max),d.SignKey)," & nameSelect & "," & branchSelect &
                                      " FROM sila_web.PosDevice d " & join &
                                      "WHERE d.Kind='desktop' AND ISNULL(d.Released,0)=0 AND " &
                                      "ISNULL(CONVERT(nvarchar(max),d.SignKey),N'')<>N'' ORDER BY d.DeviceCode"
            Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(statement, connection) With {.CommandTimeout = 30}
                Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim deviceKey As Guid
                        ' A key that does not parse as a Guid skips the row. A NULL arrives as an
                        ' empty string through Convert.ToString, so it is skipped too.
                        If Not Guid.TryParse(Convert.ToString(reader.GetValue(0), Globalization.CultureInfo.InvariantCulture), deviceKey) Then Continue While
                        ' BranchID is read as bigint and clamped below: 42 stays 42, while -5 or
                        ' 3000000000 become 0.
                        Dim branchId As Long = Convert.ToInt64(reader.GetValue(4), Globalization.CultureInfo.InvariantCulture)
                        devices.Add(New VelratoBranchMailboxDeviceRow() With {
                            .DeviceKey = deviceKey,
                            .DeviceCode = Convert.ToInt32(reader.GetValue(1), Globalization.CultureInfo.InvariantCulture),
                            .SignKey = Convert.ToString(reader.GetValue(2), Globalization.CultureInfo.InvariantCulture),
                            .Name = Convert.ToString(reader.GetValue(3), Globalization.CultureInfo.InvariantCulture),
                            .BranchId = If(branchId >= 0 AndAlso branchId <= Int32.MaxValue, CInt(branchId), 0)})
                    End While
                End Using
            End Using
        End Using
        Return devices
    End Function

    ''' <summary>
    ''' Prefers the name from the CompanyRegistryName delegate when it is set and non-blank,
    ''' otherwise the Company_db setting. Any error other than out-of-memory gives an empty string,
    ''' so the result is never Nothing.
    ''' </summary>
    Private Shared Function CompanyRegistry() As String
        Dim name As String = String.Empty
        Try
            If VelratoBranchRemoteCopy.CompanyRegistryName IsNot Nothing Then
                name = VelratoBranchRemoteCopy.CompanyRegistryName.Invoke()
            End If
            If String.IsNullOrWhiteSpace(name) Then name = Convert.ToString(VelratoConnectionSettings.Company_db)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            name = String.Empty
        End Try
        Return If(name, String.Empty)
    End Function

    ''' <summary>
    ''' xp_instance_regread reads the backup directory from the server's registry under this
    ''' instance's key, so the path is as the SQL Server service sees it. An SqlException, for
    ''' example from missing permission, is swallowed so the fallbacks still run.
    ''' </summary>
    Private Shared Function EngineBackupFolder(m As SqlClient.SqlConnection) As String
        Dim folder As String = String.Empty
        Try
            Dim rows As DataTable = SilaBranchSeedService.Table(m,
                "DECLARE @d nvarchar(4000); " &
                "EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE'," &
                "N'Software\Microsoft\MSSQLServer\MSSQLServer',N'BackupDirectory',@d OUTPUT; " &
                "SELECT @d;")
            ' Exactly one non-NULL value counts as an answer.
            If rows.Rows.Count = 1 AndAlso Not rows.Rows(0).IsNull(0) Then
                folder = Convert.ToString(rows.Rows(0)(0), Globalization.CultureInfo.InvariantCulture)
            End If
        Catch ex As SqlClient.SqlException
        End Try
        ' Falls back to the instance default backup path, then the default data path. If none is
        ' found, an IOException is thrown.
        If String.IsNullOrWhiteSpace(folder) Then folder = SilaBranchSeedService.DefaultPath(m, "InstanceDefaultBackupPath")
        If String.IsNullOrWhiteSpace(folder) Then folder = SilaBranchSeedService.DefaultPath(m, "InstanceDefaultDataPath")
        If String.IsNullOrWhiteSpace(folder) Then Throw New IOException("no backup folder")
        ' Trailing backslashes are removed: "D:\Backup\" becomes "D:\Backup".
        Return folder.TrimEnd("\"c)
    End Function

    ''' <summary>
    ''' Checks write access from this process by creating and deleting a one-byte file. The random
    ''' name keeps concurrent probes from colliding.
    ''' </summary>
    Private Shared Function CanWriteIn(folder As String) As Boolean
        Try
            If Not Directory.Exists(folder) Then Return False
            Dim probe As String = Path.Combine(folder, "VelratoMailboxProbe-" & Guid.NewGuid().ToString("N") & ".tmp")
            File.WriteAllBytes(probe, New Byte() {0})
            File.Delete(probe)
            Return True
        Catch ex As IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        Catch ex As Security.SecurityException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tries a direct delete first, and a success returns before the engine is involved.
    ''' </summary>
    Private Shared Sub DeletePlain(m As SqlClient.SqlConnection, plainPath As String)
        ' A null or empty path means nothing to remove.
        If String.IsNullOrEmpty(plainPath) Then Return
        Try
            If File.Exists(plainPath) Then File.Delete(plainPath)
            Return
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        ' After an IO or access error, SQL Server is asked to delete the file through
        ' xp_delete_file under its own service account. The path is passed as a parameter, not
        ' spliced into the text.
        Try
            If m IsNot Nothing Then SilaBranchSeedService.Exec(m, "EXEC master.dbo.xp_delete_file 0,@p;", "@p", plainPath)
        Catch ex As SqlClient.SqlException
            ' If the engine also fails, the error numbers are traced and the unencrypted file
            ' stays on disk.
            Trace.WriteLine("VELRATO_MAILBOX_SNAPSHOT_PLAIN_STAYS " & SilaBranchSeedService.SqlNumbers(ex))
        End Try
    End Sub

End Class
