' Reads legacy license server rows and device fingerprint data. VelratoLegacyLicenseTerms parses a
' DataRow into activation kind, owner and dates. VelratoLicenseSuspensionConfirmation accepts a
' row only as an authoritative license stop for exactly this application, activation and device.
' VelratoDeviceBindingPolicy classifies stored versus current fingerprints, and VelratoDeviceWire
' carries the fingerprint set and lists which values to look up.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization
Imports System.Data
Public NotInheritable Class VelratoLegacyLicenseTerms
    Public Property ActivationType As String
    Public Property ExpiresAt As Date
    Public Property StartsAt As Date
    Public Property TrialDays As Integer
    Public Property Owner As String

    ''' <summary>
    ''' Only the three exact trimmed kinds are accepted, case-sensitive. Full Version returns with
    ''' dates left at Date.MinValue and TrialDays 0; other kinds require a parseable expiry or
    ''' throw, while start and period are best effort, becoming Date.MinValue and 0 on failure.
    ''' </summary>
    Public Shared Function Read(ByVal row As DataRow) As VelratoLegacyLicenseTerms
        Dim activationKind As String = Convert.ToString(row("Activation_type")).Trim()
        If activationKind <> "Full Version" AndAlso activationKind <> "Trail Version" AndAlso activationKind <> "Subscription" Then Throw New DataException("Unsupported legacy server license kind.")
        Dim terms As New VelratoLegacyLicenseTerms With {.ActivationType = activationKind, .Owner = Convert.ToString(row("username"))}
        If activationKind = "Full Version" Then Return terms
        If Not TryDate(row("ActivationExpire"), terms.ExpiresAt) Then Throw New DataException("Missing legacy server expiration.")
        TryDate(row("ActivationTrailStart"), terms.StartsAt)
        Dim days As Integer
        Integer.TryParse(Convert.ToString(row("ActivationTrailPeriod")), days)
        terms.TrialDays = days
        Return terms
    End Function

    ''' <summary>
    ''' Date values pass straight through; text is tried against ISO-style formats with
    ''' RoundtripKind, which keeps a trailing Z as UTC, then falls back to current-culture parsing,
    ''' so that result can vary by machine locale.
    ''' </summary>
    Private Shared Function TryDate(ByVal value As Object, ByRef result As Date) As Boolean
        If TypeOf value Is Date Then
            result = CDate(value)
            Return True
        End If
        Dim text As String = Convert.ToString(value)
        Return Date.TryParseExact(text, New String() {"o", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ssZ", "yyyy-MM-ddTHH:mm:ss.fff"}, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, result) OrElse
               Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, result)
    End Function
End Class

Public NotInheritable Class VelratoLicenseSuspensionConfirmation
    Private Sub New()
    End Sub

    Public Shared Function IsConfirmed(ByVal row As DataRow, ByVal appCode As String,
                                       ByVal activationCode As String, ByVal device As String) As Boolean
        If row Is Nothing Then Return False
        ' Any of these eight columns being absent or DBNull rejects the row before any cast.
        For Each columnName As String In {"ResultCode", "DecisionClass", "StopScope", "ApplicationCode", "ActivationCode", "DeviceFingerprint", "DecisionUtc", "ServerUtc"}
            If Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return False
        Next

        ' The type check guards the CType casts below so they cannot throw.
        If TypeOf row("DecisionUtc") IsNot Date OrElse TypeOf row("ServerUtc") IsNot Date Then Return False

        Dim decisionUtc As Date = CType(row("DecisionUtc"), Date)
        Dim serverUtc As Date = CType(row("ServerUtc"), Date)
        Dim resultCode As String = CStr(row("ResultCode"))

        ' Result codes and the three identity fields match case-sensitively; a default decision
        ' date or one later than the server time is rejected.
        Return (resultCode = "SUSPENDED" OrElse resultCode = "REVOKED") _
               AndAlso CStr(row("DecisionClass")) = "AUTHORITATIVE_STOP" _
               AndAlso CStr(row("StopScope")) = "LICENSE" _
               AndAlso decisionUtc > Date.MinValue _
               AndAlso decisionUtc <= serverUtc _
               AndAlso String.Equals(CStr(row("ApplicationCode")), appCode, StringComparison.Ordinal) _
               AndAlso String.Equals(CStr(row("ActivationCode")), activationCode, StringComparison.Ordinal) _
               AndAlso String.Equals(CStr(row("DeviceFingerprint")), device, StringComparison.Ordinal)
    End Function
End Class

Public NotInheritable Class VelratoDeviceBindingPolicy
    Private Sub New()
    End Sub

    Public Shared Function Evaluate(ByVal storedFingerprint As String, ByVal currentFingerprint As String,
                                    ByVal isMachineProtected As Boolean) As SilaDeviceBindingStatus
        ' Null fingerprints become empty and whitespace is trimmed before comparison.
        Dim stored As String = If(storedFingerprint, String.Empty).Trim()
        Dim current As String = If(currentFingerprint, String.Empty).Trim()

        ' Checks run in order: an empty stored value needs verification whatever the current value
        ' is; an empty current value matches only on a machine-protected install; a
        ' case-insensitive difference is a mismatch; an equal pair is Matched if protected, else
        ' Mixed.
        If stored.Length = 0 Then Return SilaDeviceBindingStatus.VerificationRequired
        If current.Length = 0 Then Return If(isMachineProtected, SilaDeviceBindingStatus.Matched, SilaDeviceBindingStatus.Mismatch)
        If Not String.Equals(stored, current, StringComparison.OrdinalIgnoreCase) Then Return SilaDeviceBindingStatus.Mismatch
        Return If(isMachineProtected, SilaDeviceBindingStatus.Matched, SilaDeviceBindingStatus.Mixed)
    End Function
End Class

Public NotInheritable Class VelratoDeviceWire
    Public ReadOnly Fingerprint As String
    Public ReadOnly PreviousFingerprint As String
    Public ReadOnly LegacyFingerprint As String
    Public ReadOnly Version As Byte
    Public ReadOnly Quality As String
    Public ReadOnly Enabled As Boolean

    ''' <summary>
    ''' Friend keeps construction inside the assembly; outside code uses Legacy.
    ''' </summary>
    Friend Sub New(ByVal fingerprintValue As String, ByVal previous As String, ByVal legacyValue As String, ByVal versionValue As Byte, ByVal qualityValue As String, ByVal enabledValue As Boolean)
        Me.Fingerprint = fingerprintValue
        Me.PreviousFingerprint = previous
        Me.LegacyFingerprint = legacyValue
        Me.Version = versionValue
        Me.Quality = qualityValue
        Me.Enabled = enabledValue
    End Sub

    Public Shared Function Legacy(ByVal legacyFingerprint As String) As VelratoDeviceWire
        ' The legacy value fills both current and legacy slots, with version 1 and Enabled False.
        Return New VelratoDeviceWire(legacyFingerprint, Nothing, legacyFingerprint, 1, Nothing, False)
    End Function

    ''' <summary>
    ''' Candidates come in order current, previous, legacy, skipping blanks and exact duplicates;
    ''' when Enabled is False the loop stops after the first value, e.g. Legacy("X") yields only
    ''' "X".
    ''' </summary>
    Public Function LookupCandidates() As IList(Of String)
        Dim values As New List(Of String)
        For Each value As String In {Fingerprint, PreviousFingerprint, LegacyFingerprint}
            If Not String.IsNullOrWhiteSpace(value) AndAlso Not values.Contains(value) Then values.Add(value)
            If Not Enabled Then Exit For
        Next
        Return values
    End Function
End Class
