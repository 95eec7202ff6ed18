' Holds one license snapshot from the server and derives decisions from it. FromServerRow fills it
' from a DataRow, and missing or null columns fall back to defaults. The read-only properties and
' Evaluate then pass its fields to the authority and runtime policies. ParseLicenseKind and
' LegacyActivationType map the kind text in both directions. GetArabicResultMessage turns a result
' code into user-facing Arabic text.
Imports ZaldaTor.Core

Public NotInheritable Class VelratoClientLicenseState


    Public Property IsModernLicense As Boolean
    Public Property ResultCode As String = String.Empty
    Public Property LicenseKindText As String = String.Empty
    Public Property LicenseStatus As String = String.Empty
    Public Property ValidUntilUtc As DateTime?
    Public Property BillingStartsAtUtc As DateTime?
    Public Property AllowEarlyActivation As Boolean
    Public Property DurationMonths As Integer?
    Public Property HasBillingMetadata As Boolean
    Public Property LastVerifiedUtc As DateTime
    Public Property LastServerUtc As DateTime
    ''' <summary>
    ''' These defaults match the fallbacks FromServerRow uses, so a state built by hand agrees with
    ''' one read from a row that lacks these columns.
    ''' </summary>
    Public Property MaximumDevices As Integer = 1
    Public Property ExpiryWarningDays As Integer = 7
    Public Property OfflineWarningDays As Integer = 30
    Public Property OfflineBlockDays As Integer = 40
    Public Property EntitlementsVersion As Integer
    Public Property EntitlementsPipe As String = String.Empty
    Public Property EffectiveDisplayName As String = String.Empty
    Public Property DecisionClass As String = String.Empty
    Public Property StopScope As String = String.Empty
    Public Property DeviceStatus As String = String.Empty
    Public Property DecisionUtc As DateTime?
    Public Property ServerUtcWasSupplied As Boolean

    Public ReadOnly Property IsSuccessful As Boolean
        Get
            Return String.Equals(ResultCode, "OK", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property AuthorityDecision As VelratoLicenseAuthorityDecision
        Get
            Return SilaLicenseAuthorityPolicy.Classify(ResultCode, DecisionClass, StopScope, DecisionUtc)
        End Get
    End Property

    ''' <summary>
    ''' This delegates to the shared field check, so code that holds only the raw values, without a
    ''' state instance, gets the identical verdict.
    ''' </summary>
    Public ReadOnly Property IsTrustworthyActiveSnapshot As Boolean
        Get
            Return IsTrustworthyActiveSnapshotFields(
                ResultCode,
                DecisionClass,
                StopScope,
                LicenseKindText,
                LicenseStatus,
                LastServerUtc,
                ServerUtcWasSupplied,
                DecisionUtc)
        End Get
    End Property

    ''' <summary>
    ''' This maps the parsed kind back to the legacy text that ParseLicenseKind also accepts. For
    ''' example, Perpetual becomes Full Version, which parses back to Perpetual. An unrecognised
    ''' kind passes the original text through unchanged.
    ''' </summary>
    Public ReadOnly Property LegacyActivationType As String
        Get
            Select Case ParseLicenseKind(LicenseKindText)
                Case LicenseKind.Perpetual
                    Return "Full Version"
                Case LicenseKind.Trial
                    Return "Trail Version"
                Case LicenseKind.Subscription
                    Return "Subscription"
                Case Else
                    Return LicenseKindText
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The kind is re-parsed from text on each call. The state's day counts, which default to 7, 30
    ''' and 40, are passed to the runtime policy together with LastVerifiedUtc and the caller's
    ''' time.
    ''' </summary>
    Public Function Evaluate(nowUtc As DateTime) As LicenseRuntimeDecision
        Return LicenseRuntimePolicy.Evaluate(
            ParseLicenseKind(LicenseKindText),
            ValidUntilUtc,
            LastVerifiedUtc,
            nowUtc,
            ExpiryWarningDays,
            OfflineWarningDays,
            OfflineBlockDays)
    End Function

    ''' <summary>
    ''' Every column is optional. A missing or DBNull column yields an empty string, Nothing, False
    ''' or the stated integer default, so only a null row throws. IsModernLicense is always True on
    ''' this path.
    ''' </summary>
    Public Shared Function FromServerRow(row As DataRow) As VelratoClientLicenseState
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))
        Dim state As New VelratoClientLicenseState()
        state.IsModernLicense = True
        state.ResultCode = ReadText(row, "ResultCode")
        state.LicenseKindText = ReadText(row, "LicenseKind")
        state.LicenseStatus = ReadText(row, "LicenseStatus")
        state.ValidUntilUtc = ReadNullableDate(row, "ValidUntilUtc")
        ' This records whether the column exists at all, even when its value is null. That
        ' distinguishes a row without the column from one that carries it empty.
        state.HasBillingMetadata = row.Table.Columns.Contains("BillingStartsAtUtc")
        state.BillingStartsAtUtc = ReadNullableDate(row, "BillingStartsAtUtc")
        state.AllowEarlyActivation = HasValue(row, "AllowEarlyActivation") AndAlso Convert.ToBoolean(row("AllowEarlyActivation"))
        ' DurationMonths stays Nothing when absent instead of taking a zero default.
        If HasValue(row, "DurationMonths") Then state.DurationMonths = Convert.ToInt32(row("DurationMonths"))
        state.MaximumDevices = ReadInteger(row, "MaxDevices", 1)
        state.ExpiryWarningDays = ReadInteger(row, "ExpiryWarningDays", 7)
        state.OfflineWarningDays = ReadInteger(row, "OfflineWarningDays", 30)
        state.OfflineBlockDays = ReadInteger(row, "OfflineBlockDays", 40)
        state.EntitlementsVersion = ReadInteger(row, "EntitlementsVersion", 0)
        state.EntitlementsPipe = ReadText(row, "EntitlementsPipe")
        state.EffectiveDisplayName = ReadText(row, "EffectiveDisplayName")
        state.DecisionClass = ReadText(row, "DecisionClass")
        state.StopScope = ReadText(row, "StopScope")
        state.DeviceStatus = ReadText(row, "DeviceStatus")
        state.DecisionUtc = ReadNullableDate(row, "DecisionUtc")
        ' When ServerUtc is missing, the flag stays False and the server time becomes MinValue,
        ' and the trust check rejects both. LastVerifiedUtc copies the same value, so verification
        ' time comes from the server clock and not the local one.
        state.ServerUtcWasSupplied = HasValue(row, "ServerUtc")
        state.LastServerUtc = If(state.ServerUtcWasSupplied, ReadDate(row, "ServerUtc", DateTime.MinValue), DateTime.MinValue)
        state.LastVerifiedUtc = state.LastServerUtc
        Return state
    End Function

    ''' <summary>
    ''' All five conditions must hold. The authority classification is Active, the kind text parses
    ''' to a known kind, the status equals Active ignoring case, a ServerUtc was supplied, and that
    ''' time is not MinValue.
    ''' </summary>
    Public Shared Function IsTrustworthyActiveSnapshotFields(
            resultCode As String,
            decisionClass As String,
            stopScope As String,
            licenseKindText As String,
            licenseStatus As String,
            lastServerUtc As DateTime,
            serverUtcWasSupplied As Boolean,
            decisionUtc As DateTime?) As Boolean
        Return SilaLicenseAuthorityPolicy.Classify(resultCode, decisionClass, stopScope, decisionUtc).Kind = SilaLicenseAuthorityKind.Active AndAlso
            ParseLicenseKind(licenseKindText) <> LicenseKind.Unknown AndAlso
            String.Equals(licenseStatus, "Active", StringComparison.OrdinalIgnoreCase) AndAlso
            serverUtcWasSupplied AndAlso
            lastServerUtc <> DateTime.MinValue
    End Function

    ''' <summary>
    ''' This returns the first non-blank trimmed value: the submitted name, then the server display
    ''' name, then the activation code. For example, a blank submission with an empty display name
    ''' and code " AB12 " returns "AB12". If all three are blank, the result is empty.
    ''' </summary>
    Public Function ResolveLocalOwnerName(submittedDisplayName As String, activationCode As String) As String
        Dim cleanDisplayName = Clean(submittedDisplayName)
        If cleanDisplayName.Length > 0 Then Return cleanDisplayName
        Dim effective = Clean(EffectiveDisplayName)
        If effective.Length > 0 Then Return effective
        Return Clean(activationCode)
    End Function

    ''' <summary>
    ''' Comparisons ignore case but not surrounding spaces, so " Trial" or Nothing gives Unknown.
    ''' Text read through ReadText is already trimmed.
    ''' </summary>
    Public Shared Function ParseLicenseKind(value As String) As LicenseKind
        If String.Equals(value, "Perpetual", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(value, "Full Version", StringComparison.OrdinalIgnoreCase) Then
            Return LicenseKind.Perpetual
        End If
        If String.Equals(value, "Trial", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(value, "Trail Version", StringComparison.OrdinalIgnoreCase) Then
            Return LicenseKind.Trial
        End If
        If String.Equals(value, "Subscription", StringComparison.OrdinalIgnoreCase) Then
            Return LicenseKind.Subscription
        End If
        Return LicenseKind.Unknown
    End Function

    ''' <summary>
    ''' This overload is for codes that need no start date; NOT_STARTED then gets a message built
    ''' from Nothing.
    ''' </summary>
    Public Shared Function GetArabicResultMessage(resultCode As String) As String
        Return GetArabicResultMessage(resultCode, Nothing)
    End Function

    Public Shared Function GetArabicResultMessage(resultCode As String, startsAtUtc As DateTime?) As String
        ' The code is trimmed and upper-cased before matching, so " ok " matches OK. Unknown codes
        ' fall to the generic message with the trimmed original in brackets, and Nothing shows as
        ' empty brackets.
        Select Case (If(resultCode, String.Empty)).Trim().ToUpperInvariant()
            Case "OK" : Return "تم تفعيل الجهاز بنجاح."
            Case "INVALID_KEY" : Return "كود التفعيل غير موجود. تحقق من كتابته."
            Case "PASSWORD_REQUIRED", "INVALID_PASSWORD" : Return "هذا الكود قديم ومحمي على الخادم. أرسل الرمز إلى سيلا لتفعيله دون كلمة مرور."
            Case "DEVICE_BOUND" : Return "هذا الكود مفعّل على جهاز آخر. لنقله: اضغط «إلغاء تفعيل الجهاز» على الجهاز القديم، أو اطلب من سيلا فك الجهاز، ثم أعد المحاولة بنفس الكود."
            Case "DEVICE_LIMIT" : Return "هذا الكود مستخدم على العدد المسموح من الأجهزة. تواصل مع سيلا."
            Case "SUSPENDED" : Return "هذا الكود موقوف مؤقتًا. تواصل مع سيلا."
            Case "REVOKED" : Return "تم إلغاء هذا الكود. تواصل مع سيلا."
            Case "EXPIRED" : Return "انتهى اشتراك هذا الكود. بعد التجديد مع سيلا يعمل الكود نفسه."
            Case "APP_MISMATCH" : Return "هذا الكود لا يخص هذا التطبيق. استخدم كود سيلا."
            Case "NOT_ACTIVATED" : Return "هذا الجهاز غير مفعّل على هذا الكود. أدخل الكود لتفعيله."
            Case "NOT_STARTED" : Return VelratoActivationMessages.NotStartedMessage(startsAtUtc)
            Case "DEVICE_BLOCKED" : Return "هذا الجهاز محظور على هذا الكود. تواصل مع سيلا."
            Case "DEVICE_DEACTIVATED" : Return "تم إلغاء تفعيل هذا الجهاز. أدخل الكود من جديد أو تواصل مع سيلا."
            Case Else : Return "تعذر التحقق من الكود. أعد المحاولة، وإن تكرر أرسل الرمز إلى سيلا. [" & (If(resultCode, String.Empty)).Trim() & "]"
        End Select
    End Function

    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return String.Empty
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    Private Shared Function Clean(value As String) As String
        Return (If(value, String.Empty)).Trim()
    End Function

    ''' <summary>
    ''' Convert.ToInt32 throws on non-numeric text, so a malformed present value fails the whole row
    ''' read instead of using the default.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow, columnName As String, defaultValue As Integer) As Integer
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return defaultValue
        Return Convert.ToInt32(row(columnName))
    End Function

    ''' <summary>
    ''' SpecifyKind labels the value as UTC without shifting it, so the column must already hold UTC
    ''' times.
    ''' </summary>
    Private Shared Function ReadDate(row As DataRow, columnName As String, defaultValue As DateTime) As DateTime
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return defaultValue
        Return DateTime.SpecifyKind(Convert.ToDateTime(row(columnName)), DateTimeKind.Utc)
    End Function

    Private Shared Function ReadNullableDate(row As DataRow, columnName As String) As DateTime?
        If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return Nothing
        Return DateTime.SpecifyKind(Convert.ToDateTime(row(columnName)), DateTimeKind.Utc)
    End Function

    Private Shared Function HasValue(row As DataRow, columnName As String) As Boolean
        Return row.Table.Columns.Contains(columnName) AndAlso Not row.IsNull(columnName)
    End Function

End Class
