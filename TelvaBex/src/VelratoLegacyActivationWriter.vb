' Activates a legacy activation code with one guarded UPDATE in its own serializable transaction,
' on a connection the caller has already opened. The update only applies to a code that is still
' unconsumed and has no device bound. Any other outcome raises a conflict exception and rolls the
' transaction back, so a code can never be taken twice or moved to another device.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Performs the guarded legacy activation-code write in its own transaction on an already open connection.
''' </summary>
Public NotInheritable Class VelratoLegacyActivationWriter
    ''' <summary>
    ''' The private constructor means the class is used only through its shared method.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Marks exactly one unconsumed code as activated without rebinding its device.
    ''' </summary>
    Public Shared Sub MarkActivated(connection As SqlConnection, request As VelratoLegacyActivationWriteRequest)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The legacy activation connection must already be open.")
        ' Each value is trimmed and must be non-empty and no longer than the matching SQL
        ' parameter size. Parameters therefore never truncate text silently.
        Dim activationCode = Required(request.ActivationCode, NameOf(request.ActivationCode), 75)
        Dim clientApp = Required(request.ApplicationCode, NameOf(request.ApplicationCode), 50)
        Dim username = Required(request.UserName, NameOf(request.UserName), 250)
        Dim serial = Required(request.DeviceSerial, NameOf(request.DeviceSerial), 100)
        Dim [type] = Required(request.ActivationType, NameOf(request.ActivationType), 50)
        ' Date.MinValue is treated as "not supplied", because a Date can never be Nothing.
        If request.ActivatedAt = Date.MinValue Then Throw New ArgumentException("ActivatedAt is required.", NameOf(request))
        ' Full-version licences store this dash placeholder in all three trial columns. Only trial
        ' licences overwrite them.
        Dim period = "----------"
        Dim trialStart = "----------"
        Dim trialExpiry = "----------"
        If Not request.IsFullVersion Then
            If request.TrialDays < 0 Then Throw New ArgumentOutOfRangeException(NameOf(request.TrialDays))
            ' Trial values are stored as text in the current culture, so the same date may be
            ' written differently on machines with different regional settings. For example,
            ' TrialDays 14 is stored as "14".
            period = request.TrialDays.ToString(CultureInfo.CurrentCulture)
            trialStart = request.TrialStartsAt.ToString(CultureInfo.CurrentCulture)
            trialExpiry = request.TrialExpiresAt.ToString(CultureInfo.CurrentCulture)
        End If

        ' Serializable isolation together with UPDLOCK and HOLDLOCK makes two concurrent
        ' activations of the same code queue behind each other. The second one then finds
        ' Activation_Status already 1 and matches no row.
        Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            Try
                ' The WHERE clause is the guard: matching code and app, not yet activated or
                ' licensed, and a User_Serial that is null, empty or only spaces. A code already
                ' bound to a device is never changed here.
                Using command As New SqlCommand(
                    "UPDATE dbo.ActivationCodes WITH (UPDLOCK,HOLDLOCK) " &
                    "SET Activation_Status=1,LIC_FLG=1,User_Serial=@DeviceSerial," &
                    "Activation_type=@ActivationType,username=@UserName,LIC_PLAN=N'Customized'," &
                    "PermissionUpdated=1,activeDate=@ActiveDate,activetime=@ActiveTime," &
                    "ActivationTrailPeriod=@TrialPeriod,ActivationTrailStart=@TrialStart," &
                    "ActivationExpire=@TrialExpiry " &
                    "WHERE ActivationCode=@ActivationCode AND App_Name=@AppCode " &
                    "AND Activation_Status=0 AND LIC_FLG=0 " &
                    "AND NULLIF(LTRIM(RTRIM(User_Serial)),N'') IS NULL;",
                    connection, transaction)
                    command.Parameters.Add("@DeviceSerial", SqlDbType.NVarChar, 100).Value = serial
                    command.Parameters.Add("@ActivationType", SqlDbType.NVarChar, 50).Value = [type]
                    command.Parameters.Add("@UserName", SqlDbType.NVarChar, 250).Value = username
                    command.Parameters.Add("@ActiveDate", SqlDbType.NVarChar, 50).Value =
                        request.ActivatedAt.Date.ToString(CultureInfo.CurrentCulture)
                    ' Produces a 12-hour time in the current culture. In an English culture,
                    ' 14:05:09 becomes "02:05:09 PM".
                    command.Parameters.Add("@ActiveTime", SqlDbType.NVarChar, 50).Value =
                        request.ActivatedAt.ToString("hh:mm:ss tt", CultureInfo.CurrentCulture)
                    command.Parameters.Add("@TrialPeriod", SqlDbType.NVarChar, 100).Value = period
                    command.Parameters.Add("@TrialStart", SqlDbType.NVarChar, 100).Value = trialStart
                    command.Parameters.Add("@TrialExpiry", SqlDbType.NVarChar, 50).Value = trialExpiry
                    command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = activationCode
                    command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = clientApp
                    ' Zero rows means the code is unknown, belongs to another app or is already
                    ' used. More than one row would mean duplicate codes. Both cases are refused.
                    If command.ExecuteNonQuery() <> 1 Then
                        Throw New VelratoLegacyActivationConflictException()
                    End If
                End Using
                transaction.Commit()
            Catch
                ' After the server has already rolled back a failed transaction, Connection
                ' becomes Nothing. The check avoids calling Rollback a second time in that case,
                ' and the original exception is then rethrown.
                If transaction.Connection IsNot Nothing Then transaction.Rollback()
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Trims the value, rejects Nothing or blank with ArgumentException and rejects over-long text
    ''' with ArgumentOutOfRangeException. For example, " ABC " with a limit of 75 returns "ABC".
    ''' </summary>
    Private Shared Function Required(value As String, parameterName As String, maximumLength As Integer) As String
        Dim normalized = If(value, String.Empty).Trim()
        If normalized.Length = 0 Then Throw New ArgumentException("A value is required.", parameterName)
        If normalized.Length > maximumLength Then Throw New ArgumentOutOfRangeException(parameterName)
        Return normalized
    End Function
End Class
