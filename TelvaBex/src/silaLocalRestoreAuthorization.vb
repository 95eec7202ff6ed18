' Gates a local backup restore behind a snapshot of the session taken when the restore screen
' opens. Capture records the user number, session cache key, permission identity, server, database
' and a random salt. AssertContextAndPermission rechecks that snapshot against the live session
' and connection and checks the backup permission. VerifyPassword must succeed before
' AssertAuthorized, which compares the salted digest it stored with a fresh read of the user's
' password. The two trailing classes are plain property holders.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaLocalRestoreAuthorization
    Private ReadOnly sessionIsAuthenticated As Func(Of Boolean)
    Private ReadOnly sessionKey As String
    Private ReadOnly permissionIdentity As String
    Private ReadOnly userNo As Long
    Private ReadOnly server As String
    Private ReadOnly database As String
    Private ReadOnly salt As Byte()
    ''' <summary>
    ''' Salted digest stored by a successful VerifyPassword; Nothing means no password is currently
    ''' verified.
    ''' </summary>
    Private passwordProof() As Byte

    ''' <summary>
    ''' Private, so instances come only from Capture, which has already checked authentication and a
    ''' positive user number.
    ''' </summary>
    Private Sub New(isAuthenticated As Func(Of Boolean), currentUser As Long)
        sessionIsAuthenticated = isAuthenticated
        userNo = currentUser
        sessionKey = VelratoSessionContext.Current.CacheKey
        permissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()

        Dim localConnection = TelvaBexModule.OBJ.SQLconn
        server = localConnection.DataSource
        ' A closed shared connection falls back to the configured database name;
        ' AssertContextAndPermission makes the same choice so both sides compare alike.
        database = If(localConnection.State = ConnectionState.Open,
                      localConnection.Database,
                      Convert.ToString(TelvaBexModule.DataBaseName))
        ' A fresh 32-byte salt per instance keeps one snapshot's digests from matching another's,
        ' even for the same password.
        salt = New Byte(31) {}
        Using random As New RNGCryptoServiceProvider()
            random.GetBytes(salt)
        End Using
    End Sub

    Friend Shared Function Capture(isAuthenticated As Func(Of Boolean)) As SilaLocalRestoreAuthorization
        ' Returns Nothing rather than throwing when there is no callback, the session is
        ' unauthenticated, or the user number is 0; a negative number throws.
        If isAuthenticated Is Nothing OrElse Not isAuthenticated() Then Return Nothing

        Dim currentUser = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If currentUser = 0 Then Return Nothing
        If currentUser < 0 Then
            Throw New UnauthorizedAccessException("لم تكتمل جلسة المستخدم الحالية.")
        End If

        Return New SilaLocalRestoreAuthorization(isAuthenticated, currentUser)
    End Function

    ''' <summary>
    ''' Throws UnauthorizedAccessException at the first failed check: cloud runtime online, session
    ''' or user changed, server or database differs, or the BarBackups legacy field is not
    ''' executable.
    ''' </summary>
    Friend Sub AssertContextAndPermission(connectionString As String, registry As String)
        If SilaCloudRuntime.IsOnline Then
            Throw New UnauthorizedAccessException("افتح النشاط المحلي المطلوب قبل الاستعادة.")
        End If
        ' Each captured identity value must equal its live counterpart ordinally, so any re-login
        ' or permission change since Capture forces the screen to be reopened.
        If Not sessionIsAuthenticated() OrElse
           userNo <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse
           Not String.Equals(sessionKey, VelratoSessionContext.Current.CacheKey, StringComparison.Ordinal) OrElse
           Not String.Equals(permissionIdentity,
                             VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
                             StringComparison.Ordinal) Then
            Throw New UnauthorizedAccessException(
                "تغير المستخدم أو صلاحياته. أغلق شاشة الاستعادة وافتحها من جديد.")
        End If

        Dim target As New SqlClient.SqlConnectionStringBuilder(connectionString)
        Dim localConnection = TelvaBexModule.OBJ.SQLconn
        Dim localDatabase = If(localConnection.State = ConnectionState.Open,
                               localConnection.Database,
                               Convert.ToString(TelvaBexModule.DataBaseName))
        ' Names compare ignoring case, and the snapshot must agree with every source at once:
        ' target connection string, live connection, CurrentDatabase result and configured name.
        If Not String.Equals(server, target.DataSource, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(server, localConnection.DataSource, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(database, VelratoPortableRestoreService.CurrentDatabase(connectionString, registry), StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(database, localDatabase, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(database,
                             Convert.ToString(TelvaBexModule.DataBaseName),
                             StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException("تغير النشاط المفتوح. أعد فتح الاستعادة من النشاط المطلوب.")
        End If
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarBackups", False) Then
            Throw New UnauthorizedAccessException("ليست لديك صلاحية استعادة النسخة الاحتياطية.")
        End If
    End Sub

    Friend Function VerifyPassword(connectionString As String, registry As String,
                                   enteredPassword As String) As Boolean
        ' Clearing first means a failed or throwing attempt leaves no earlier proof, so
        ' AssertAuthorized fails until a new success.
        ResetPasswordVerification()
        AssertContextAndPermission(connectionString, registry)
        If String.IsNullOrEmpty(enteredPassword) Then Return False

        Dim databasePassword = ReadCurrentPassword(connectionString)
        ' A missing user row or an empty entry returns False without storing a proof.
        If databasePassword Is Nothing OrElse
           Not String.Equals(enteredPassword, databasePassword, StringComparison.Ordinal) Then
            Return False
        End If

        passwordProof = PasswordDigest(databasePassword)
        Return True
    End Function

    Friend Sub AssertAuthorized(connectionString As String, registry As String)
        AssertContextAndPermission(connectionString, registry)
        If passwordProof Is Nothing Then
            Throw New UnauthorizedAccessException("أدخل كلمة مرور المستخدم الحالي أولًا.")
        End If

        Dim databasePassword = ReadCurrentPassword(connectionString)
        If databasePassword Is Nothing Then
            Throw New UnauthorizedAccessException("لم يعد المستخدم الحالي موجودًا في النشاط.")
        End If

        Dim currentProof = PasswordDigest(databasePassword)
        Try
            ' Both digests are 32-byte SHA-256 outputs. Every byte pair is XORed into one
            ' accumulator, so the loop always runs to the end; for example, 0x5A against 0x5B
            ' gives 0x01 and triggers the exception.
            Dim difference = 0
            For i As Integer = 0 To passwordProof.Length - 1
                difference = difference Or (passwordProof(i) Xor currentProof(i))
            Next
            If difference <> 0 Then
                Throw New UnauthorizedAccessException(
                    "تغيرت كلمة المرور. أغلق شاشة الاستعادة وافتحها من جديد.")
            End If
        Finally
            ' The fresh digest is wiped whether the comparison passes or throws.
            Array.Clear(currentProof, 0, currentProof.Length)
        End Try
    End Sub

    Friend Sub ResetPasswordVerification()
        If passwordProof IsNot Nothing Then
            Array.Clear(passwordProof, 0, passwordProof.Length)
        End If
        passwordProof = Nothing
    End Sub

    Private Function ReadCurrentPassword(connectionString As String) As String
        Using connection As New SqlClient.SqlConnection(connectionString)
            Using command As New SqlClient.SqlCommand(
                "SELECT TOP(1) UserPassword FROM dbo.TblUser WHERE UserNo=@user",
                connection)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                connection.Open()
                Dim value = command.ExecuteScalar()
                ' A missing row and a NULL column both return Nothing, which callers treat as
                ' failure.
                If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
                Return Convert.ToString(value, CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    Private Function PasswordDigest(value As String) As Byte()
        Dim valueBytes = Encoding.UTF8.GetBytes(value)
        ' Salt comes first, then the UTF-8 password bytes; with the password "abc" the material is
        ' 35 bytes, and the hash is 32 bytes.
        Dim material(salt.Length + valueBytes.Length - 1) As Byte
        Buffer.BlockCopy(salt, 0, material, 0, salt.Length)
        Buffer.BlockCopy(valueBytes, 0, material, salt.Length, valueBytes.Length)
        Try
            Using sha256 As SHA256 = SHA256.Create()
                Return sha256.ComputeHash(material)
            End Using
        Finally
            ' Buffers holding password bytes are zeroed even if hashing throws.
            Array.Clear(valueBytes, 0, valueBytes.Length)
            Array.Clear(material, 0, material.Length)
        End Try
    End Function
End Class

''' <summary>
''' Properties only, with no logic or validation.
''' </summary>
Public Class SilaCloudRestoreInfo
    Public Property RequestId As Guid
    Public Property CompanyId As Guid
    Public Property State As String
    Public Property Size As Long
    Public Property Sha256 As String
    Public Property SourceTitle As String
    Public Property TargetTitle As String
    Public Property SourceBackupDate As String
    Public Property ErrorCode As String
End Class

''' <summary>
''' Properties only, with no logic or validation.
''' </summary>
Public Class SilaCloudRestoreDraft
    Public Property RequestId As Guid
    Public Property CompanyId As Guid
    Public Property FileName As String
    Public Property Size As Long
    Public Property Sha256 As String
End Class
