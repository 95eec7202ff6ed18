''' <summary>Snapshot of the web app's configured secure access for the status screens.</summary>
Friend NotInheritable Class SilaWebSecureLinkStatus
    ''' <summary>
    ''' Kind is compared to "Online" ignoring case; when it matches, the cloud holds the
    ''' certificate, so Valid and PendingText skip the expiry, verification and host checks.
    ''' </summary>
    Public Property Kind As String = ""            ' e.g. Online
    Public Property Slug As String = ""
    Public Property Host As String = ""            ' configured hostname
    Public Property Url As String = ""             ' configured origin
    Public Property PrivateIp As String = ""
    Public Property IssuedUtc As DateTime?
    Public Property NotAfterUtc As DateTime?
    Public Property LastRenewalAttemptUtc As DateTime?
    Public Property LastRenewalError As String = ""
    Public Property Database As String = ""
    ''' <summary>
    ''' Defaults to True, so a snapshot that never sets it is not reported as awaiting verification.
    ''' </summary>
    Public Property Verified As Boolean = True
    ''' <summary>
    ''' Nothing means no configured host was recorded, and Configured then accepts Host as it is;
    ''' any other value must equal Host, ignoring case.
    ''' </summary>
    Public Property ConfiguredHost As String = Nothing
    Public Property PendingReason As String = ""   ' e.g. register | dns
    Public Property PendingError As String = ""
    Public Property NextAttemptUtc As DateTime?
    Public Property RequestedSlug As String = ""
    Public Property TunnelUrl As String = ""            ' public share URL while a tunnel is active
    Public Property TunnelPendingHost As String = ""

    Public ReadOnly Property PublicUrl As String
        Get
            ' A non-empty tunnel URL takes precedence over the configured origin, and the chosen
            ' value is passed through SilaWebAppUrl.ForUser.
            Return SilaWebAppUrl.ForUser(If(TunnelUrl <> "", TunnelUrl, Url))
        End Get
    End Property

    Public ReadOnly Property IsSet As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(Host)
        End Get
    End Property

    Public ReadOnly Property IsOnline As Boolean
        Get
            Return String.Equals(Kind, "Online", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property Configured As Boolean
        Get
            ' Online always counts as configured, even with an empty Host.
            Return IsOnline OrElse (IsSet AndAlso (ConfiguredHost Is Nothing OrElse
                                                 String.Equals(ConfiguredHost, Host, StringComparison.OrdinalIgnoreCase)))
        End Get
    End Property

    Public ReadOnly Property DaysLeft As Integer?
        Get
            If Not NotAfterUtc.HasValue Then Return Nothing
            ' Floor rounds toward negative infinity: 1.6 days left gives 1, and 0.01 days past
            ' expiry gives -1, so Expired turns true as soon as NotAfterUtc passes.
            Return CInt(Math.Floor((NotAfterUtc.Value - Date.UtcNow).TotalDays))
        End Get
    End Property

    Public ReadOnly Property Expired As Boolean
        Get
            Return DaysLeft.HasValue AndAlso DaysLeft.Value < 0
        End Get
    End Property

    Public ReadOnly Property Valid As Boolean
        Get
            ' Host is required even when online, so an online snapshot without a Host is not
            ' valid.
            Return IsSet AndAlso (IsOnline OrElse (Not Expired AndAlso Verified AndAlso Configured))
        End Get
    End Property

    Public ReadOnly Property PendingText As String
        Get
            ' The checks run in a fixed order, and the first match wins: online, no host, expired,
            ' not configured, then not verified.
            If IsOnline Then Return ""
            If Not IsSet Then
                ' Without a host, only a failed registration yields text, with the next retry time
                ' appended when one is scheduled.
                If PendingReason = "register" AndAlso PendingError <> "" Then Return PendingError & RetryClause()
                Return ""
            End If
            If Expired Then
                Return "انتهت شهادة الرابط الآمن، ويجددها سيلا تلقائيًا كل ساعة؛ أو اضغط «تجديد الشهادة» في «خيارات متقدمة»."
            End If
            If Not Configured Then
                Return "صدرت شهادة الرابط الآمن، وبقي إعدادها على الخادم: اضغط «تشغيل سيلا ويب» ووافق على طلب ويندوز."
            End If
            If Not Verified Then
                If PendingError <> "" Then Return PendingError
                ' With no stored error, a "dns" reason is described as WEB_DNS_REBIND, and any
                ' other reason as WEB_TLS_NOT_READY.
                Return SilaWebSecureLink.Describe(If(PendingReason = "dns", "WEB_DNS_REBIND", "WEB_TLS_NOT_READY"), 0, "", True)
            End If
            Return ""
        End Get
    End Property

    Private Function RetryClause() As String
        ' With no scheduled attempt the clause is empty; otherwise it shows the local time as
        ' HH:mm in parentheses.
        If Not NextAttemptUtc.HasValue Then Return ""
        Return " (المحاولة التالية " & NextAttemptUtc.Value.ToLocalTime().ToString("HH:mm",
       System.Globalization.CultureInfo.InvariantCulture) & ")"
    End Function

    Public ReadOnly Property StateText As String
        Get
            If Not IsSet Then Return If(PendingText <> "", PendingText, "غير مفعّل")
            If IsOnline Then Return "مفعّل على سحابة سيلا (الشهادة على الخادم)"
            ' An expired certificate reuses PendingText and appends the last renewal error when
            ' there is one.
            If Expired Then Return PendingText & If(LastRenewalError = "", "", " آخر محاولة: " & LastRenewalError)
            If PendingText <> "" Then Return PendingText
            If Not NotAfterUtc.HasValue Then
                Return If(LastRenewalError = "", "صدرت الشهادة، ويجددها سيلا تلقائيًا", "تعذر التجديد: " & LastRenewalError)
            End If
            ' Value cannot be missing here, because NotAfterUtc was checked just above.
            Dim days = DaysLeft.Value
            If LastRenewalError <> "" Then Return "تعذر التجديد: " & LastRenewalError & " (تبقى " & days.ToString(System.Globalization.CultureInfo.InvariantCulture) & " يومًا، ويعيد سيلا المحاولة تلقائيًا)"
            ' Thirty days is the cutoff: 12 days left shows a countdown, while 45 days left falls
            ' through to the expiry date.
            If days <= 30 Then Return "تنتهي خلال " & days.ToString(System.Globalization.CultureInfo.InvariantCulture) & " يومًا، ويجددها سيلا تلقائيًا على الجهاز الرئيسي"
            Return "الشهادة صالحة حتى " & NotAfterUtc.Value.ToLocalTime().ToString("yyyy/MM/dd",
       System.Globalization.CultureInfo.InvariantCulture) & " وتُجدَّد تلقائيًا"
        End Get
    End Property

End Class
