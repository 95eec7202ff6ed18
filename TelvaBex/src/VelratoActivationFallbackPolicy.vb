' Decides whether activation may fall back to the legacy path, reads an original activation date
' from loosely typed input, and supplies the Arabic error for a missing legacy user name. All
' members are shared and independent, and the private constructor prevents instances.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ZaldaTor.Core

Public NotInheritable Class VelratoActivationFallbackPolicy


    Private Sub New()
    End Sub

    ''' <summary>
    ''' A locally modern install never falls back. If the modern check did not handle the request,
    ''' legacy is allowed only when no state exists. Otherwise only an INVALID_KEY answer qualifies,
    ''' and only when kind, status, device status, entitlements and expiry are all empty, the
    ''' decision is blank or INCONCLUSIVE, and the stop scope is blank or NONE.
    ''' </summary>
    Public Shared Function CanUseLegacy(modernHandled As Boolean,
                                        state As VelratoClientLicenseState,
                                        locallyModern As Boolean) As Boolean
        If locallyModern Then Return False
        If Not modernHandled Then Return state Is Nothing
        If state Is Nothing Then Return False
        Return String.Equals(state.ResultCode, "INVALID_KEY", StringComparison.OrdinalIgnoreCase) AndAlso
            String.IsNullOrWhiteSpace(state.LicenseKindText) AndAlso
            String.IsNullOrWhiteSpace(state.LicenseStatus) AndAlso
            String.IsNullOrWhiteSpace(state.DeviceStatus) AndAlso
            String.IsNullOrWhiteSpace(state.EntitlementsPipe) AndAlso
            Not state.ValidUntilUtc.HasValue AndAlso
            (String.IsNullOrWhiteSpace(state.DecisionClass) OrElse String.Equals(state.DecisionClass, "INCONCLUSIVE", StringComparison.OrdinalIgnoreCase)) AndAlso
            (String.IsNullOrWhiteSpace(state.StopScope) OrElse String.Equals(state.StopScope, "NONE", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Exact ISO-style formats are tried first. A numeric date such as 03/04/2024 returns False
    ''' because either part could be the day. Dates like 13/04/2024 or 05/05/2024 go on to the
    ''' current-culture parse, where MinValue is treated as no date.
    ''' </summary>
    Public Shared Function TryReadOriginalDate(value As Object, ByRef result As DateTime) As Boolean
        If TypeOf value Is DateTime Then
            result = CDate(value)
            Return result > DateTime.MinValue
        End If
        Dim text = Convert.ToString(value).Trim()
        If DateTime.TryParseExact(text, {"o", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ssZ", "yyyy-MM-ddTHH:mm:ss.fff"},
                                  CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, result) Then
            Return True
        End If
        Dim numericDate = Regex.Match(text, "^(\d{1,2})[/-](\d{1,2})[/-]\d{4}(?:\s|$)")
        If numericDate.Success Then
            Dim first = Integer.Parse(numericDate.Groups(1).Value, CultureInfo.InvariantCulture)
            Dim second = Integer.Parse(numericDate.Groups(2).Value, CultureInfo.InvariantCulture)
            If first <= 12 AndAlso second <= 12 AndAlso first <> second Then Return False
        End If
        Return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, result) AndAlso result > DateTime.MinValue
    End Function

    ''' <summary>
    ''' An empty result means the name is present and there is no error.
    ''' </summary>
    Public Shared Function LegacyUserNameError(userName As String) As String
        If String.IsNullOrWhiteSpace(userName) Then
            Return "اسم المستخدم مطلوب عند تفعيل كود قديم. أدخل الاسم ثم أعد المحاولة."
        End If
        Return String.Empty
    End Function

End Class
