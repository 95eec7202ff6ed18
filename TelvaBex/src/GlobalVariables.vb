' Holds the application's shared licensing state and the checks built on it. FormAccess decides
' feature access from an optional override delegate, a scoped runtime decision, a user bypass, and
' finally a permission set cached from ActivationModule. It may trigger local license
' initialization once, until ResetActivationInitializationGuard clears the guard. SendEmail
' assembles the activation record, machine and location details, and sends them over SMTP.
' GET_LICENSE_PLAN_STRING maps a module list to a display label.
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Module GlobalVariables
    Public MachineSerial As String = ""
    Public ActivationDateTime As Date
    Public ActivationExpireDate As Date
    ''' <summary>
    ''' Lets FormAccess attempt local license initialization only once; it is cleared only by
    ''' ResetActivationInitializationGuard.
    ''' </summary>
    Private ActivationInitializationRetryAttempted As Boolean
    ''' <summary>
    ''' When set, FormAccess returns this delegate's answer and skips every other check, with a null
    ''' answer treated as False.
    ''' </summary>
    Public ReferenceLicenceAnswer As Func(Of String, Boolean?)
    Public ActivationKeyCode As String = ""
    Public ActivationKeyOwner As String = ""
    Public ActivateionType As String = ""
    Public ActivationRemainDays As String = ""
    Public activeflg As Boolean = False
    Public activation_flg As Integer = 0
    Public licFlag As Boolean = False
    ''' <summary>
    ''' Looks up the activation code's stored record, collects machine and IP-location details, and
    ''' sends them as a plain-text message over SMTP on port 587 with SSL. Any exception, including
    ''' a failed lookup, parse or send, is swallowed, so callers get no signal that nothing was
    ''' sent.
    ''' </summary>
    Public Sub SendEmail(ByVal ActivationCode As String, ByVal Mailto As String, ByVal mailfrom As String, ByVal MailfromPassword As String)
        Try
            ' Reuses the shared ActiveConn and opens it only when closed, so the connection string
            ' is reassigned only in that case.
            If ActiveConn.State = ConnectionState.Closed Then
                ActiveConn.ConnectionString = ServerConnectionString
                ActiveConn.Open()
            End If
            Dim StrActivationInfo As String = ""
            Dim SqlA As New SqlDataAdapter("select * from activationcodes where ActivationCode=@ActivationCode", ActiveConn)
            ' A null code is sent as an empty string, which normally matches no row and yields the
            ' fallback owner text.
            SqlA.SelectCommand.Parameters.AddWithValue("@ActivationCode", If(ActivationCode, ""))
            Dim TempDt As New DataTable
            SqlA.Fill(TempDt)
            If TempDt.Rows.Count = 0 Then
                StrActivationInfo = "Unable to get Owner info."
            Else
                StrActivationInfo = "Activation Key: " & TempDt.Rows(0)("ActivationCode") & vbNewLine
                StrActivationInfo = StrActivationInfo & "Owner Name: " & TempDt.Rows(0)("username") & vbNewLine
                StrActivationInfo = StrActivationInfo & "Owner Machine Serial: " & TempDt.Rows(0)("User_Serial") & vbNewLine
                StrActivationInfo = StrActivationInfo & "Owner Activation Status: " & TempDt.Rows(0)("Activation_Status") & vbNewLine
                StrActivationInfo = StrActivationInfo & "Owner License Status: " & TempDt.Rows(0)("LIC_FLG") & vbNewLine
            End If
            SqlA.Dispose()
            TempDt.Dispose()
            ' The time text is split on spaces and its first three pieces are used later; a
            ' shorter result throws and ends the method through the catch.
            Dim time() As String = Split(DorteNex.UserInfo.Machine_IP.GetNISTTime("utcnist.colorado.edu").ToString())

            Dim strSource As String = DorteNex.UserInfo.Machine_IP.DownloadData(New Uri("http://www.find-ip-address.org/"))
            Dim strMachineIPInfo As String = ""
            ' Without downloaded page text the location block stays empty, but the message is
            ' still sent.
            If strSource IsNot Nothing Then
                DorteNex.UserInfo.Machine_IP.ipLookup = DorteNex.UserInfo.Machine_IP.ExtractSubject(strSource, "My IP Country Name:", "IP Address Lookup Location")
                DorteNex.UserInfo.Machine_IP.flagLocation = DorteNex.UserInfo.Machine_IP.ExtractSubject(DorteNex.UserInfo.Machine_IP.ipLookup, "</font>&nbsp;&nbsp;<img src='", "'><br><strong>My IP Country Continent<")
                ' In Visual Basic the bound 8 means nine slots, 0 through 8, one per detail line.
                Dim strInfo(8) As String
                strInfo(0) = "Country: " + DorteNex.UserInfo.Machine_IP.country()
                strInfo(1) = "PhonePrefix: " + DorteNex.UserInfo.Machine_IP.phonePrefix(DorteNex.UserInfo.Machine_IP.countryCode())
                strInfo(2) = "City: " + DorteNex.UserInfo.Machine_IP.city()
                strInfo(3) = "Region: " + DorteNex.UserInfo.Machine_IP.Region()
                strInfo(4) = "Public IP: " + DorteNex.UserInfo.Machine_IP.publicIP()
                strInfo(5) = "ISP: " + DorteNex.UserInfo.Machine_IP.isp()
                strInfo(6) = "Broadband: " + DorteNex.UserInfo.Machine_IP.netBroadband()
                strInfo(7) = "Latitude: " + DorteNex.UserInfo.Machine_IP.latitude() + "° N"
                strInfo(8) = "Longtitude: " + DorteNex.UserInfo.Machine_IP.longtitude() + "° E"
                strMachineIPInfo = String.Join(vbNewLine, strInfo)

            End If
            Dim mail As New System.Net.Mail.MailMessage(mailfrom, Mailto)
            mail.Subject = "Sila Activation Center"
            Dim strMessage As String
            strMessage = "An illegal activation attempt was detected for a device that is not authorized to activate a copy of BEST SENDER software." + vbCrLf + vbCrLf
            Dim strMachineInfo As String
            strMachineInfo = "Machine Name: " + System.Net.Dns.GetHostName()
            strMessage += "Activation Legal Owner info: " + vbCrLf + StrActivationInfo + vbCrLf + vbCrLf
            strMessage += "Un-authorized Machine info: " + vbCrLf + strMachineInfo + vbCrLf
            Dim ipAddress() As System.Net.IPAddress = System.Net.Dns.GetHostAddresses(strMachineInfo)
            strMessage += strMachineIPInfo + vbCrLf + vbCrLf
            strMessage &= "Operating Time: " & Now() & " (local time)   -   " & time(0) & "  " & time(1) & " " & time(2) & " (utc time)"
            mail.Body = strMessage
            mail.IsBodyHtml = False
            Dim smtp As New System.Net.Mail.SmtpClient
            smtp.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
            smtp.UseDefaultCredentials = False
            Dim credentials As New System.Net.NetworkCredential(mailfrom, MailfromPassword)
            smtp.Credentials = credentials
            smtp.Host = "smtp-Mail.outlook.com"
            smtp.Port = 587
            smtp.EnableSsl = True
            smtp.Send(mail)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Call this to let the next FormAccess call retry local license initialization.
    ''' </summary>
    Public Sub ResetActivationInitializationGuard()
        ActivationInitializationRetryAttempted = False
    End Sub

    ''' <summary>
    ''' Shared by SendEmail and any other caller; it is opened lazily and never closed here.
    ''' </summary>
    Public ActiveConn As New SqlConnection()
    Public TimeDetectFlg As Boolean = False
    Public ActivationTrailDays As String = ""
    Public IsModernLicense As Boolean = False
    Public ModernLicenseKind As String = ""
    Public ModernLicenseStatus As String = ""
    Public LastLicenseVerifiedUtc As DateTime = DateTime.MinValue
    Public LastLicenseServerUtc As DateTime = DateTime.MinValue
    Public MaximumLicensedDevices As Integer = 1
    Public LicenseEntitlementsVersion As Integer = 0
    Public LicenseExpiryWarningDays As Integer = 7
    Public LicenseOfflineWarningDays As Integer = 30
    Public LicenseOfflineBlockDays As Integer = 40
    Public ActivationModule As String = ""
    Public PermissionList As String = ""
    ''' <summary>Caches the parsed permission list so repeated checks avoid splitting the string again.</summary>
    Private ActivationPermissionCacheText As String = Nothing
    Private ActivationPermissionCache As HashSet(Of String) = Nothing
    Private ReadOnly ActivationPermissionCacheLock As New Object()

    ''' <summary>
    ''' Clears both cache fields under the lock, so the next lookup rebuilds the set from the
    ''' current ActivationModule.
    ''' </summary>
    Public Sub ResetActivationPermissionCache()
        SyncLock ActivationPermissionCacheLock
            ActivationPermissionCacheText = Nothing
            ActivationPermissionCache = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds the permission set from ActivationModule (not PermissionList), rebuilding only when
    ''' the trimmed text differs. Null or blank text becomes "None". For example, "Golden | Reports
    ''' " splits on " | " into "Golden" and "Reports", which matches "reports" because the set
    ''' ignores case. "Golden|Reports" has no spaced separator, so it stays one entry.
    ''' </summary>
    Private Function GetActivationPermissionCache() As HashSet(Of String)
        Dim cacheKey As String = (If(ActivationModule, "None")).Trim()

        If cacheKey = String.Empty Then
            cacheKey = "None"
        End If

        SyncLock ActivationPermissionCacheLock
            If ActivationPermissionCache IsNot Nothing AndAlso String.Equals(ActivationPermissionCacheText, cacheKey, StringComparison.Ordinal) Then
                Return ActivationPermissionCache
            End If

            ActivationPermissionCacheText = cacheKey
            Dim parts = cacheKey.Split(New String() {" | "}, StringSplitOptions.None)
            ' Empty pieces are dropped, so a trailing separator adds no blank permission.
            ActivationPermissionCache = New HashSet(Of String)(parts.Select(Function(x) x.Trim()).Where(Function(x) x <> String.Empty), StringComparer.OrdinalIgnoreCase)
            Return ActivationPermissionCache
        End SyncLock
    End Function
    ''' <summary>
    ''' Returns whether a permission tag is granted. Checks run in a fixed order and the first one
    ''' that decides wins. showFalseMessage is not read in this body.
    ''' </summary>
    Public Function FormAccess(ByVal PermissionTag As String, Optional showFalseMessage As Boolean = False) As Boolean
        Dim RefanswerObj As Boolean?

        If ReferenceLicenceAnswer Is Nothing = False Then
            RefanswerObj = ReferenceLicenceAnswer(PermissionTag)
            If RefanswerObj Is Nothing Then
                RefanswerObj = False
            End If
            Return RefanswerObj
        End If


        ' Holding the runtime gate covers the scoped check, the one-time initialization and the
        ' cache read, so concurrent checks cannot interleave them.
        SyncLock SilaActivationRuntime.LicensePermissionGate
            Dim scopedDecision As Boolean
            If SilaActivationRuntime.TryEvaluateScopedPermission(PermissionTag, scopedDecision) Then
                Return scopedDecision
            End If

            Dim normalizedPermissionTag As String = If(PermissionTag, String.Empty).Trim()

            ' Outside company service scope, a user value that converts to "0" is granted
            ' everything before any license state is consulted.
            If Not SilaExecutionUserContext.Current.IsCompanyServiceScope AndAlso OBJ.ToDec(User) = "0" Then
                Return True
            End If

            ' The guard is set before initializing, so a failed attempt is only traced and is not
            ' retried on later calls.
            If Not SilaActivationRuntime.IsLocalLicenseInitialized AndAlso Not ActivationInitializationRetryAttempted Then
                ActivationInitializationRetryAttempted = True
                Dim initializationState = SilaActivationRuntime.EnsureLocalLicenseInitialized(False, Nothing, False)
                If initializationState.Status <> SilaLocalLicenseInitializationStatus.Ready Then
                    Trace.WriteLine("License permission check could not initialize local state. Status=" & initializationState.Status.ToString() & "; Requested=" & normalizedPermissionTag)
                End If
            End If

            Dim permissionCache As HashSet(Of String) = GetActivationPermissionCache()

            ' A "Premium" entry grants every tag, including an empty one.
            If permissionCache.Contains("Premium") Then
                Return True
            End If

            ' A blank or null tag is granted only through the earlier checks or Premium.
            If normalizedPermissionTag <> String.Empty AndAlso permissionCache.Contains(normalizedPermissionTag) Then
                Return True
            End If

            Return False
        End SyncLock
    End Function
    ''' <summary>
    ''' Returns the label for the first listed module found in the plan table, checking modules left
    ''' to right and ignoring case. For example, "Reports | Golden" returns the Golden label. The
    ''' argument must not be null, because Split is called on it directly.
    ''' </summary>
    Public Function GET_LICENSE_PLAN_STRING(ByVal ActivationModule_ As String) As String

        Dim planDictionary As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        planDictionary.Add("NONE", "الباقة: لا يوجد")
        planDictionary.Add("PREMIUM", "الباقة: بريميوم")
        planDictionary.Add("Golden", "الباقة: ذهبية")

        Dim moduleName_list As IEnumerable(Of String) = ActivationModule_.Split(New String() {" | "}, StringSplitOptions.None).Select(Function(x) x.Trim())

        For Each moduleName_ In moduleName_list
            If planDictionary.ContainsKey(moduleName_) Then
                Return planDictionary(moduleName_)
            End If
        Next

        ' Any list with no known plan name, such as "Reports", gets the custom-plan label.
        Return "الباقة: مخصصة"

    End Function

End Module
