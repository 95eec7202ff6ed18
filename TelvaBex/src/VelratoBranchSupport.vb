' Publishes a branch program update by checking a setup file, copying it into a local folder on
' the branch server, sharing that folder over the network, and recording the offer as a single row
' in the branch database. PlaceOffer runs these steps in that order and stops at the first one
' that fails, returning a message. TryReadOffer reads the stored row back into a
' VelratoBranchUpdateOffer. The share name and setup file name are used in both the local folder
' and the network path, and LocalFolderOverride can redirect the folder.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

''' <summary>
''' إدارة إصدارات تحديث برنامج الفرع: الموضع المشترك على خادم الفرع، وصحة ملف التثبيت
''' قبل نسخه، وتسجيل الإصدار المعروض في قاعدة بيانات الفرع.
''' </summary>
Public NotInheritable Class VelratoBranchUpdate

    ''' <summary>
    ''' The SQL text in this class writes the table name literally, so changing this constant alone
    ''' does not change which table is created, written or read.
    ''' </summary>
    Public Const OfferTableName As String = "dbo.TblVelratoBranchUpdate"
    ''' <summary>اسم مشاركة مجلد التحديث على خادم الفرع.</summary>
    Public Const ShareName As String = "VelratoBranchUpdate"

    ''' <summary>اسم ملف التثبيت في مجلد التحديث المشترك.</summary>
    Public Const SetupFileName As String = "TelvaBex-Setup.exe"

    ''' <summary>
    ''' Does nothing when the table already exists. The CHECK(Id=1) on the primary key allows at
    ''' most one row, so the table holds only the current offer.
    ''' </summary>
    Public Const CreateOfferTableSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchUpdate',N'U') IS NULL " &
        "CREATE TABLE dbo.TblVelratoBranchUpdate(" &
        "Id tinyint NOT NULL CONSTRAINT PK_TblVelratoBranchUpdate PRIMARY KEY CONSTRAINT CK_TblVelratoBranchUpdate_Id CHECK(Id=1)," &
        "Version nvarchar(40) NOT NULL," &
        "SetupPath nvarchar(400) NOT NULL," &
        "SizeBytes bigint NOT NULL," &
        "PlacedUtc datetime2 NOT NULL);"

    ''' <summary>مسار يُستعاض به عن المجلد المحلي للمشاركة إن لم يكن فارغًا.</summary>
    Public Shared LocalFolderOverride As String = String.Empty

    ''' <summary>
    ''' The private constructor prevents instances; all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ShareSetupPath(machineName As String) As String
        ' For example, "SRV01" gives \\SRV01\VelratoBranchUpdate\TelvaBex-Setup.exe. A null name
        ' gives a path with nothing between the leading slashes and the share.
        Return "\\" & (If(machineName, String.Empty)).Trim() & "\" & ShareName & "\" & SetupFileName
    End Function

    ''' <summary>
    ''' المجلد المحلي للمشاركة على خادم الفرع، في جذر قرص مجلد النظام.
    ''' </summary>
    Public Shared Function LocalFolder() As String
        ' Any non-empty override is returned as it is, with no drive-root derivation.
        If LocalFolderOverride.Length > 0 Then Return LocalFolderOverride
        ' The first three characters of the system folder give the drive root. For example,
        ' "C:\Windows\system32" gives "C:\VelratoBranchUpdate".
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.System).Substring(0, 3), ShareName)
    End Function

    ''' <summary>
    ''' يرفض ملف التثبيت إن لم يوجد، أو كان أصغر من 1 ميغابايت، أو لم يكن ملفًا تنفيذيًا،
    ''' أو تعذرت قراءة إصداره، أو كان إصداره أقدم من الإصدار المعطى؛ ويعيد السبب في reason.
    ''' </summary>
    Public Shared Function VerifySetupPackage(path As String,
                                              floorVersion As String,
                                              ByRef reason As String,
                                              Optional ByRef fileVersion As String = Nothing) As Boolean
        ' Both outputs are cleared first, so even the early returns never pass back values from an
        ' earlier call.
        reason = String.Empty
        fileVersion = String.Empty
        If String.IsNullOrWhiteSpace(path) OrElse Not File.Exists(path) Then
            reason = "MISSING"
            Return False
        End If
        ' The minimum size is 1048576 bytes, so a 900 KB file gets TRUNCATED before it is opened.
        If New FileInfo(path).Length < 1048576L Then
            reason = "TRUNCATED"
            Return False
        End If
        Using stream As FileStream = File.OpenRead(path)
            ' The first two bytes must be 'M' and 'Z', the signature at the start of Windows
            ' executables. Because OrElse short-circuits, a wrong first byte ends the check
            ' without reading the second.
            If stream.ReadByte() <> &H4D OrElse stream.ReadByte() <> &H5A Then
                reason = "NOT_EXECUTABLE"
                Return False
            End If
        End Using
        Dim versionText As String = FileVersionInfo.GetVersionInfo(path).FileVersion
        ' ProductVersion is used only when FileVersion is empty or blank.
        If String.IsNullOrWhiteSpace(versionText) Then versionText = FileVersionInfo.GetVersionInfo(path).ProductVersion
        fileVersion = (If(versionText, String.Empty)).Trim()
        Dim parsed As Version = Nothing
        ' Version.TryParse needs two to four numeric parts, so a version such as "2" or "2.1 beta"
        ' gives VERSION_UNREADABLE.
        If Not Version.TryParse(fileVersion, parsed) Then
            reason = "VERSION_UNREADABLE"
            Return False
        End If
        Dim floor As Version = Nothing
        If Version.TryParse((If(floorVersion, String.Empty)).Trim(), floor) AndAlso parsed.CompareTo(floor) < 0 Then
            reason = "OLDER_THAN_ANNOUNCED"
            Return False
        End If
        Return True
    End Function

    Public Shared Function Sha256OfFile(path As String) As String
        Using stream As FileStream = File.OpenRead(path)
            Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                ' BitConverter separates bytes with dashes, which are removed, leaving 64
                ' uppercase hexadecimal characters.
                Return BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", String.Empty)
            End Using
        End Using
    End Function

    Public Shared Function BuildShareScript(folder As String) As String
        Dim sb As New Text.StringBuilder()
        sb.AppendLine("@echo off")
        ' إن كانت المشاركة قائمة من قبل ينتهي السكربت بنجاح دون إعادة إنشائها.
        sb.AppendLine("net share VelratoBranchUpdate >nul 2>&1 && exit /b 0")
        ' Runs only when the share does not exist yet. The folder is quoted so paths with spaces
        ' work, and Everyone gets read access.
        sb.AppendLine("net share VelratoBranchUpdate=""" & folder & """ /GRANT:Everyone,READ")
        ' The script exits with net share's own result; ShareFolder returns it, and PlaceOffer
        ' counts only 0 as success.
        sb.Append("exit /b %ERRORLEVEL%")
        Return sb.ToString()
    End Function

    Public Shared Function ShareFolder(runner As ISilaBranchElevatedRunner,
                                       folder As String,
                                       Optional timeoutMilliseconds As Integer = 120000) As Integer
        If runner Is Nothing Then Return -1
        ' A new GUID in the name keeps concurrent calls from overwriting each other's script.
        Dim script As String = Path.Combine(Path.GetTempPath(), "VelratoBranchShare-" & Guid.NewGuid().ToString("N") & ".cmd")
        Try
            ' The file is written without a byte order mark, so cmd does not see stray bytes
            ' before "@echo off".
            File.WriteAllText(script, BuildShareScript(folder), New System.Text.UTF8Encoding(False))
            Return runner.Run(VelratoBranchServerMachine.CommandInterpreter(), "/c """ & script & """", timeoutMilliseconds)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return -1
        Finally
            Try
                ' The temporary script is removed whether or not it ran successfully, and a failed
                ' delete is ignored so it cannot change the result.
                If File.Exists(script) Then File.Delete(script)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' يتحقق من ملف التثبيت، وينسخه إلى المجلد المشترك على الخادم ويشارك المجلد،
    ''' ثم يسجّل الإصدار في جدول الموضع.
    ''' </summary>
    Public Shared Function PlaceOffer(branchDatabaseConnectionString As String,
                                      setupPath As String,
                                      programVersion As String,
                                      machineName As String,
                                      runner As ISilaBranchElevatedRunner,
                                      ByRef message As String) As Boolean
        message = String.Empty
        Dim reason As String = String.Empty
        Dim fileVersion As String = String.Empty
        ' The running program's version is the floor, so the setup file must be at least as new.
        ' The version read from the file, not programVersion, is what gets recorded.
        If Not VerifySetupPackage(setupPath, programVersion, reason, fileVersion) Then
            message = DescribeRefusal(reason)
            Return False
        End If

        Dim folder As String = LocalFolder()
        Dim destination As String = Path.Combine(folder, SetupFileName)
        Try
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            ' This overwrites any earlier setup file. If a later step fails, the copied file stays
            ' in the folder.
            File.Copy(setupPath, destination, True)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            message = "تعذر نسخ ملف التحديث إلى المجلد المشترك على الخادم."
            Return False
        End Try

        Dim shareCode As Integer = ShareFolder(runner, folder)
        If shareCode <> 0 Then
            ' Exit code 1223 gets the message asking the user to retry and approve the Windows
            ' permission prompt. Any other non-zero code, including -1, gets the general message.
            message = If(shareCode = 1223,
                "أُلغي طلب إذن ويندوز لمشاركة المجلد؛ أعد المحاولة ووافق عليه.",
                "تعذر تجهيز مجلد التحديث المشترك على الخادم. أعد المحاولة.")
            Return False
        End If

        Dim size As Long = 0
        Try
            ' If the copied file cannot be measured, its size is recorded as 0 and placement
            ' continues.
            size = New FileInfo(destination).Length
        Catch
        End Try
        ' يُنشأ الجدول عند الحاجة إن لم يكن موجودًا.
        Try
            Using connection As New SqlConnection(branchDatabaseConnectionString)
                connection.Open()
                ' Table creation and the row replacement share one transaction. If any exception
                ' occurs, nothing is committed and the previous row stays.
                Using transaction As SqlTransaction = connection.BeginTransaction()
                    Using build As New SqlCommand(CreateOfferTableSql, connection, transaction) With {.CommandTimeout = 60}
                        build.ExecuteNonQuery()
                    End Using
                    ' The delete comes first because the single-row primary key would reject a
                    ' second insert with Id 1.
                    Using place As New SqlCommand(
                        "DELETE FROM dbo.TblVelratoBranchUpdate; " &
                        "INSERT dbo.TblVelratoBranchUpdate(Id,Version,SetupPath,SizeBytes,PlacedUtc) VALUES(1,@v,@p,@s,SYSUTCDATETIME());",
                        connection, transaction) With {.CommandTimeout = 60}
                        place.Parameters.Add("@v", SqlDbType.NVarChar, 40).Value = VelratoBranchServerStore.Cut(fileVersion, 40)
                        ' The recorded path is the network path built from machineName, not the
                        ' local destination the file was copied to.
                        place.Parameters.Add("@p", SqlDbType.NVarChar, 400).Value = VelratoBranchServerStore.Cut(ShareSetupPath(machineName), 400)
                        place.Parameters.Add("@s", SqlDbType.BigInt).Value = size
                        place.ExecuteNonQuery()
                    End Using
                    transaction.Commit()
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            message = "تعذر تسجيل التحديث في قاعدة بيانات الفرع."
            Return False
        End Try
        message = "وُضع التحديث على خادم الفرع، وسيُعرض على أجهزة الفرع عند الدخول."
        Return True
    End Function

    ''' <summary>
    ''' Turns the reason codes set by VerifySetupPackage into user messages. An unknown code,
    ''' including an empty one, gets the generic refusal.
    ''' </summary>
    Private Shared Function DescribeRefusal(reason As String) As String
        Select Case reason
            Case "MISSING"
                Return "ملف التحديث غير موجود في المكان المحدد."
            Case "TRUNCATED"
                Return "ملف التحديث أصغر من أن يكون ملف تثبيت سليمًا."
            Case "NOT_EXECUTABLE"
                Return "الملف المختار ليس ملف تثبيت."
            Case "VERSION_UNREADABLE"
                Return "تعذر معرفة إصدار ملف التثبيت."
            Case "OLDER_THAN_ANNOUNCED"
                Return "إصدار ملف التثبيت أقدم من برنامج هذا الجهاز؛ ائتِ بإصدارًا أحدث."
            Case Else
                Return "رفض البرنامج ملف التحديث."
        End Select
    End Function

    ''' <summary>
    ''' يقرأ التحديث المعروض من قاعدة بيانات الفرع، ويعيد Nothing إن لم يوجد الجدول
    ''' أو سجل صالح، أو تعذرت القراءة.
    ''' </summary>
    Public Shared Function TryReadOffer(connectionString As String) As VelratoBranchUpdateOffer
        ' Every failure, from opening the connection to converting values, returns Nothing, so a
        ' read error looks the same as having no offer.
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' إن لم يوجد الجدول تُعاد نتيجة فارغة بالأعمدة نفسها.
                Using command As New SqlCommand(
                    "IF OBJECT_ID(N'dbo.TblVelratoBranchUpdate',N'U') IS NULL " &
                    "SELECT CAST(NULL AS nvarchar(40)) AS Version,CAST(NULL AS nvarchar(400)) AS SetupPath," &
                    "CAST(NULL AS bigint) AS SizeBytes,CAST(NULL AS datetime2) AS PlacedUtc WHERE 1=0; " &
                    "ELSE SELECT TOP(1) Version,SetupPath,SizeBytes,PlacedUtc FROM dbo.TblVelratoBranchUpdate WHERE Id=1;",
                    connection) With {.CommandTimeout = 15}
                    Using reader As SqlDataReader = command.ExecuteReader()
                        ' No row, including the always-empty result when the table is absent,
                        ' means no offer.
                        If Not reader.Read() Then Return Nothing
                        ' Convert.ToString turns a null column into an empty string, which the
                        ' check below rejects. A null SizeBytes becomes 0.
                        Dim offer As New VelratoBranchUpdateOffer() With {
                            .Version = Convert.ToString(reader("Version"), CultureInfo.InvariantCulture).Trim(),
                            .SetupPath = Convert.ToString(reader("SetupPath"), CultureInfo.InvariantCulture).Trim(),
                            .SizeBytes = If(IsDBNull(reader("SizeBytes")), 0L, Convert.ToInt64(reader("SizeBytes"), CultureInfo.InvariantCulture))
                        }
                        If reader.IsDBNull(reader.GetOrdinal("PlacedUtc")) Then
                            offer.PlacedUtc = DateTime.MinValue
                        Else
                            ' The value was stored with SYSUTCDATETIME but comes back with
                            ' unspecified kind, so it is marked UTC here without shifting it.
                            offer.PlacedUtc = DateTime.SpecifyKind(Convert.ToDateTime(reader("PlacedUtc"), CultureInfo.InvariantCulture), DateTimeKind.Utc)
                        End If
                        If offer.Version.Length = 0 OrElse offer.SetupPath.Length = 0 Then Return Nothing
                        Return offer
                    End Using
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

End Class

''' <summary>
''' يصف التحديث المعروض على الخادم: الإصدار، ومسار ملف التثبيت على الشبكة، وحجمه، ووقت وضعه.
''' </summary>
Public NotInheritable Class VelratoBranchUpdateOffer

    Public Property Version As String = String.Empty

    Public Property SetupPath As String = String.Empty

    ''' <summary>
    ''' This is 0 when the stored size is null or the file could not be measured at placement.
    ''' </summary>
    Public Property SizeBytes As Long

    ''' <summary>
    ''' This is DateTime.MinValue when the stored time is null; otherwise its kind is Utc.
    ''' </summary>
    Public Property PlacedUtc As DateTime

End Class

''' <summary>
''' A plain holder of public fields with no behavior here. Family starts as an empty string, and the
''' other fields start at their type defaults.
''' </summary>
Public NotInheritable Class VelratoBranchOutboxDocument
    Public Family As String = String.Empty
    Public Kind As Integer
    Public Sheet As Long
    Public Id As Long
    Public DocDate As DateTime
    Public Saved As DateTime
End Class
