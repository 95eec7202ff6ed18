' Turns raw input from a WhatsApp messaging screen into checked values and display text: recipient
' lists, phone numbers, access decisions, attachments, previews and status labels. Imported
' recipient rows flow through PrepareImport or ApplyImport, which normalize each number to E.164,
' drop duplicates and mark eligibility; ApplyPhoneVerificationState and the verification guards
' then update those rows, and the preview, review, export and fingerprint builders read only the
' rows that are still selected and eligible. Row-returning methods build new row objects through
' CopyImportRow rather than editing the caller's rows, except that Reject marks the row it is
' given. The fingerprints are SHA-256 digests of a length-prefixed binary encoding, so the order
' of the writes is part of the result. The class holds no state, so calls need no set order beyond
' passing each method the rows an earlier one returned.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' All members are Shared and the constructor is private, so the type is never instantiated; every
''' result depends only on the arguments of that call.
''' </summary>
Public NotInheritable Class SilaWhatsAppCenterPresenter
    ''' <summary>
    ''' Width in logical pixels at 96 DPI; BulkScrollExtentWidth scales it to the device DPI.
    ''' </summary>
    Private Const BulkLogicalScrollWidth As Integer = 980

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A non-blank prepared source kind wins and is paired with its trimmed id, which may end up
    ''' empty. Otherwise the source falls back to the WhatsAppCenter kind keyed by the account id,
    ''' so account 42 gives the id "42".
    ''' </summary>
    Public Shared Function ResolveIndividualSource(
        preparedSourceKind As String,
        preparedSourceId As String,
        recipientAccountId As Long) As VelratoWhatsAppIndividualSourceIdentity
        Dim sourceKind = If(preparedSourceKind, String.Empty).Trim()
        If sourceKind.Length > 0 Then
            Return New VelratoWhatsAppIndividualSourceIdentity(sourceKind, If(preparedSourceId, String.Empty).Trim())
        End If
        Return New VelratoWhatsAppIndividualSourceIdentity(
            "WhatsAppCenter",
            recipientAccountId.ToString(CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Scales the logical width by dpi/96 and rounds up. At 120 DPI, 980 × 1.25 = 1225; at 144 DPI
    ''' it is 1470. A zero or negative dpi is treated as 96, which gives 980.
    ''' </summary>
    Friend Shared Function BulkScrollExtentWidth(dpi As Integer) As Integer
        Dim safeDpi = If(dpi > 0, dpi, 96)
        Return CInt(Math.Ceiling(CDbl(BulkLogicalScrollWidth) * safeDpi / 96R))
    End Function

    ''' <summary>
    ''' A missing attachment means a plain text message. The kind is matched case-insensitively but
    ''' returned in its canonical spelling, and any other kind, including null, throws instead of
    ''' being guessed.
    ''' </summary>
    Public Shared Function MessageKindForAttachment(attachment As SilaWhatsAppOutboxAttachment) As String
        If attachment Is Nothing Then Return "Text"
        If String.Equals(attachment.AttachmentKind, "Image", StringComparison.OrdinalIgnoreCase) Then Return "Image"
        If String.Equals(attachment.AttachmentKind, "Document", StringComparison.OrdinalIgnoreCase) Then Return "Document"
        If String.Equals(attachment.AttachmentKind, "Video", StringComparison.OrdinalIgnoreCase) Then Return "Video"
        If String.Equals(attachment.AttachmentKind, "Audio", StringComparison.OrdinalIgnoreCase) Then Return "Audio"
        If String.Equals(attachment.AttachmentKind, "Sticker", StringComparison.OrdinalIgnoreCase) Then Return "Sticker"
        Throw New InvalidOperationException("WA_ATTACHMENT_KIND_NOT_ALLOWED")
    End Function

    ''' <summary>
    ''' Splits one CSV line on commas outside quotes and trims each field. Quote characters
    ''' themselves are dropped; a doubled quote inside a quoted section gives one literal quote. For
    ''' the input a, "b,""c""" ,d this returns a, b,"c" and d. A null or empty line yields one empty
    ''' field, and an unclosed quote throws.
    ''' </summary>
    Public Shared Function ParseCsvLine(line As String) As List(Of String)
        Dim values As New List(Of String)()
        Dim current As New StringBuilder()
        Dim inQuotes As Boolean
        For index = 0 To If(line, String.Empty).Length - 1
            Dim character = line(index)
            If character = """"c Then
                ' The doubled-quote escape is honoured only inside quotes; outside, two quotes
                ' just toggle the mode on and off and add nothing.
                If inQuotes AndAlso index + 1 < line.Length AndAlso line(index + 1) = """"c Then
                    current.Append(""""c)
                    ' Skips the second quote of the escaped pair so that it is not read again as a
                    ' toggle.
                    index += 1
                Else
                    inQuotes = Not inQuotes
                End If
            ElseIf character = ","c AndAlso Not inQuotes Then
                values.Add(current.ToString().Trim())
                current.Clear()
            Else
                current.Append(character)
            End If
        Next
        If inQuotes Then Throw New FormatException("WA_CSV_UNCLOSED_QUOTE")
        ' The final field has no trailing comma, so it is added after the loop. This is why a line
        ' with no commas still returns one value.
        values.Add(current.ToString().Trim())
        Return values
    End Function

    ''' <summary>
    ''' Returns a fresh list of the non-null existing rows followed by the new candidate. The
    ''' candidate is always appended, even when it is a duplicate or invalid, and is then marked
    ''' ineligible with an Arabic reason. A blank consent becomes "Unknown". The existing rows are
    ''' copied, not re-checked.
    ''' </summary>
    Friend Shared Function AddManualRecipient(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        name As String,
        phone As String,
        consentStatus As String) As List(Of VelratoWhatsAppImportRow)
        Dim rows As New List(Of VelratoWhatsAppImportRow)(If(existing, Enumerable.Empty(Of VelratoWhatsAppImportRow)()).Where(Function(item) item IsNot Nothing).[Select](Function(item) CopyImportRow(item)))
        Dim safeConsent = If(String.IsNullOrWhiteSpace(consentStatus), "Unknown", consentStatus.Trim())
        Dim candidate As New VelratoWhatsAppImportRow() With {
            .Name = If(name, String.Empty).Trim(),
            .OriginalPhone = If(phone, String.Empty).Trim(),
            .ImportedConsentStatus = safeConsent,
            .Selected = True,
            .IsEligible = True
        }
        Try
            candidate.RecipientE164 = VelratoWhatsAppE164.Normalize(candidate.OriginalPhone)
            ' Each existing row is compared by its stored E.164 value, or by its original phone
            ' when that is blank, after normalizing it again. An existing row whose number cannot
            ' be normalized counts as no match instead of aborting the check.
            If rows.Any(Function(item)
                            Try
                                Return String.Equals(
                                    VelratoWhatsAppE164.Normalize(If(String.IsNullOrWhiteSpace(item.RecipientE164), item.OriginalPhone, item.RecipientE164)),
                                    candidate.RecipientE164,
                                    StringComparison.Ordinal)
                            Catch ex As ArgumentException
                                Return False
                            End Try
                        End Function) Then
                candidate.IsEligible = False
                candidate.ExclusionReason = "رقم مكرر"
            End If
        Catch ex As ArgumentException
            candidate.IsEligible = False
            candidate.ExclusionReason = "رقم غير صالح"
        End Try
        rows.Add(candidate)
        Return rows
    End Function

    ''' <summary>
    ''' Goes through ApplyImport in Merge mode with account id 0 and consent "Unknown". The new row
    ''' therefore lands in Rows when it is valid and unique, or in RejectedRows otherwise, and the
    ''' existing rows are rechecked as ApplyImport describes.
    ''' </summary>
    Public Shared Function AddManualRecipient(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        name As String,
        phone As String,
        consentReader As Func(Of String, Long, String)) As VelratoWhatsAppImportResult
        Dim input As New VelratoWhatsAppImportInput() With {
            .AccountId = 0,
            .Name = name,
            .Phone = phone,
            .ConsentStatus = "Unknown",
            .Selected = True
        }
        Return ApplyImport(existing, {input}, SilaWhatsAppImportMode.Merge)
    End Function

    ''' <summary>
    ''' Same as the account-less overload, but carries the given account id. Negative ids throw
    ''' before anything is built; zero is accepted.
    ''' </summary>
    Public Shared Function AddManualRecipient(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        name As String,
        phone As String,
        accountId As Long,
        consentReader As Func(Of String, Long, String)) As VelratoWhatsAppImportResult
        If accountId < 0 Then Throw New ArgumentOutOfRangeException(NameOf(accountId))
        Dim input As New VelratoWhatsAppImportInput() With {
            .AccountId = accountId,
            .Name = name,
            .Phone = phone,
            .ConsentStatus = "Unknown",
            .Selected = True
        }
        Return ApplyImport(existing, {input}, SilaWhatsAppImportMode.Merge)
    End Function

    ''' <summary>
    ''' Like the overload above, but consent is left unset, so ApplyImport stores an empty consent
    ''' status instead of "Unknown".
    ''' </summary>
    Public Shared Function AddManualRecipient(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        name As String,
        phone As String,
        accountId As Long) As VelratoWhatsAppImportResult
        If accountId < 0 Then Throw New ArgumentOutOfRangeException(NameOf(accountId))
        Dim input As New VelratoWhatsAppImportInput() With {
            .AccountId = accountId,
            .Name = name,
            .Phone = phone,
            .Selected = True
        }
        Return ApplyImport(existing, {input}, SilaWhatsAppImportMode.Merge)
    End Function

    ''' <summary>
    ''' Only user number 0 counts as administrator; every other value, negative ones included,
    ''' returns False.
    ''' </summary>
    Public Shared Function IsAdministrator(authenticatedUserNumber As Long) As Boolean
        Return authenticatedUserNumber = 0
    End Function

    ''' <summary>
    ''' The checks run in a fixed order: sign-in, then licence, then permission. Only the first
    ''' failure is reported, so a signed-out user with no licence gets WA_AUTH_REQUIRED. User number
    ''' 0 passes the sign-in check, and only negative numbers are treated as not signed in.
    ''' </summary>
    Public Shared Function EvaluateAccess(
        authenticatedUserNumber As Long,
        hasEntitlement As Boolean,
        hasBarWhatsAppPermission As Boolean) As VelratoWhatsAppCenterAccessResult
        If authenticatedUserNumber < 0 Then
            Return Denied("WA_AUTH_REQUIRED", "يجب تسجيل الدخول لاستخدام مركز واتساب.")
        End If
        If Not hasEntitlement Then
            Return Denied("WA_ENTITLEMENT_DENIED", "ترخيص واتساب غير متاح أو منتهي.")
        End If
        If Not hasBarWhatsAppPermission Then
            Return Denied("WA_PERMISSION_DENIED", "لا تتوفر لديك صلاحية استخدام واتساب.")
        End If
        ' An allowed result carries empty code and message strings rather than null, so callers
        ' can show them without checking.
        Return New VelratoWhatsAppCenterAccessResult With {.Allowed = True, .DiagnosticCode = String.Empty, .UserMessageArabic = String.Empty}
    End Function

    ''' <summary>
    ''' Builds an E.164 number from a separate country code and mobile. Numbers already starting
    ''' with + or 00 ignore the country code. Digits that already begin with the code get only a +
    ''' prefix. Otherwise leading zeros are stripped and the code is prepended: code 44 with mobile
    ''' 07700 900123 gives +447700900123.
    ''' </summary>
    Public Shared Function NormalizePhone(countryCode As String, mobile As String) As String
        Dim rawPhone = CompactPhoneDisplay(mobile, NameOf(mobile))
        ' The country code is checked before the mobile's form is looked at, so an invalid code
        ' throws even when the mobile carries its own + prefix.
        Dim safeCountryCode = NormalizeCountryCode(countryCode)
        If rawPhone.StartsWith("+", StringComparison.Ordinal) OrElse rawPhone.StartsWith("00", StringComparison.Ordinal) Then
            Return VelratoWhatsAppE164.Normalize(rawPhone)
        End If
        ' A local number whose digits happen to begin with the code's digits is also taken as
        ' already carrying the code.
        If rawPhone.StartsWith(safeCountryCode, StringComparison.Ordinal) Then
            Return VelratoWhatsAppE164.Normalize("+" & rawPhone)
        End If
        rawPhone = rawPhone.TrimStart("0"c)
        Return VelratoWhatsAppE164.Normalize("+" & safeCountryCode & rawPhone)
    End Function

    ''' <summary>
    ''' An empty code defaults to 218. A leading + or 00 is removed, and the rest must be one to
    ''' three ASCII digits not starting with 0. So 00218 becomes 218, while 044 throws because its
    ''' first digit is 0.
    ''' </summary>
    Private Shared Function NormalizeCountryCode(value As String) As String
        Dim digits = CompactPhoneDisplay(value, "countryCode")
        If digits.Length = 0 Then Return "218"
        Dim trimmed = digits
        If digits.StartsWith("+", StringComparison.Ordinal) Then
            trimmed = digits.Substring(1)
        ElseIf digits.StartsWith("00", StringComparison.Ordinal) Then
            trimmed = digits.Substring(2)
        End If
        If trimmed.Length = 0 OrElse trimmed.Length > 3 OrElse trimmed(0) = "0"c Then
            Throw New ArgumentException("رمز الدولة غير صالح.", "countryCode")
        End If
        ' A + left in the middle, as in 2+1, survives CompactPhoneDisplay and is caught here.
        For Each character In trimmed
            If character < "0"c OrElse character > "9"c Then
                Throw New ArgumentException("رمز الدولة غير صالح.", "countryCode")
            End If
        Next
        Return trimmed
    End Function

    ''' <summary>
    ''' Keeps ASCII digits and + wherever they appear, silently drops whitespace, hyphens,
    ''' parentheses and dots, and throws on anything else. Digits from other scripts, such as
    ''' Arabic-Indic digits, are rejected. The parameter name is passed through so the exception
    ''' names the caller's argument.
    ''' </summary>
    Private Shared Function CompactPhoneDisplay(value As String, parameterName As String) As String
        Dim safeValue = If(value, String.Empty)
        Dim builder As New StringBuilder()
        For Each character In safeValue
            If character >= "0"c AndAlso character <= "9"c Then
                builder.Append(character)
            ElseIf character = "+"c Then
                builder.Append(character)
            ElseIf Not Char.IsWhiteSpace(character) AndAlso character <> "-"c AndAlso character <> "("c AndAlso character <> ")"c AndAlso character <> "."c Then
                Throw New ArgumentException("رقم هاتف واتساب غير صالح.", parameterName)
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Returns an Arabic label for how this device sends. Only the shared-queue member mode uses
    ''' the dispatcher fingerprint; it is trimmed and shown after the label, or replaced by a
    ''' "dispatcher not set" text when blank. Unlisted modes get an "unknown mode" label.
    ''' </summary>
    Public Shared Function RouteText(
        mode As VelratoWhatsAppDeviceMode,
        dispatcherFingerprint As String) As String
        Select Case mode
            Case VelratoWhatsAppDeviceMode.Independent
                Return "هذا الجهاز يرسل مباشرة"
            Case VelratoWhatsAppDeviceMode.SharedQueueDispatcher
                Return "هذا الجهاز موزع للطابور المشترك"
            Case VelratoWhatsAppDeviceMode.SharedQueueMember
                Dim fingerprint = If(dispatcherFingerprint, String.Empty).Trim()
                If fingerprint.Length = 0 Then Return "جهاز التوزيع غير محدد"
                Return "يرسل عبر جهاز التوزيع: " & fingerprint
            Case Else
                Return "وضع الجهاز غير معروف"
        End Select
    End Function

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Public Shared Function MemberNeedsDispatcherSessionKey() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Turns inputs into rows in input order and de-duplicates by normalized number; the first
    ''' occurrence wins. Later duplicates and unparseable numbers stay in the list with an Arabic
    ''' exclusion reason, and IsEligible is not set for them. Null items become rows with empty
    ''' fields and go through the same normalization. Only rows within this call are compared; no
    ''' existing list is consulted.
    ''' </summary>
    Friend Shared Function PrepareImport(
        inputs As IEnumerable(Of VelratoWhatsAppImportInput)) As List(Of VelratoWhatsAppImportRow)
        Dim rows As New List(Of VelratoWhatsAppImportRow)()
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        If inputs Is Nothing Then Return rows
        For Each item In inputs
            Dim row As New VelratoWhatsAppImportRow() With {
                .AccountId = If(item Is Nothing, 0, item.AccountId),
                .Name = If(item Is Nothing, String.Empty, If(item.Name, String.Empty).Trim()),
                .OriginalPhone = If(item Is Nothing, String.Empty, If(item.Phone, String.Empty).Trim()),
                .ImportedConsentStatus = If(item Is Nothing, String.Empty, If(item.ConsentStatus, String.Empty).Trim()),
                .Selected = item IsNot Nothing AndAlso item.Selected
            }
            Try
                row.RecipientE164 = VelratoWhatsAppE164.Normalize(row.OriginalPhone)
                If seen.Contains(row.RecipientE164) Then
                    row.ExclusionReason = "رقم مكرر"
                Else
                    seen.Add(row.RecipientE164)
                    row.IsEligible = True
                    row.ExclusionReason = String.Empty
                End If
            Catch ex As ArgumentException
                row.ExclusionReason = "رقم غير صالح"
            End Try
            rows.Add(row)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Forwards only existing, inputs and mode to the three-argument overload.
    ''' </summary>
    Public Shared Function ApplyImport(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        inputs As IEnumerable(Of VelratoWhatsAppImportInput),
        mode As SilaWhatsAppImportMode,
        consentReader As Func(Of String, Long, String)) As VelratoWhatsAppImportResult
        Return ApplyImport(existing, inputs, mode)
    End Function

    ''' <summary>
    ''' Merges or replaces the recipient list. In Merge mode the existing rows are processed first,
    ''' so an existing number beats a new input with the same number. In Replace mode existing rows
    ''' are ignored and only inputs are checked against each other. Accepted rows go to Rows;
    ''' invalid or duplicate rows go to RejectedRows. Existing rows that are not on WhatsApp are the
    ''' exception: they stay in Rows but are deselected and excluded.
    ''' </summary>
    Public Shared Function ApplyImport(
        existing As IEnumerable(Of VelratoWhatsAppImportRow),
        inputs As IEnumerable(Of VelratoWhatsAppImportInput),
        mode As SilaWhatsAppImportMode) As VelratoWhatsAppImportResult
        ' Any enum value other than Merge or Replace throws, so adding a new mode needs handling
        ' here first.
        If mode <> SilaWhatsAppImportMode.Merge AndAlso mode <> SilaWhatsAppImportMode.Replace Then
            Throw New ArgumentOutOfRangeException(NameOf(mode))
        End If

        Dim result As New VelratoWhatsAppImportResult()
        Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
        If mode = SilaWhatsAppImportMode.Merge AndAlso existing IsNot Nothing Then
            For Each existingRow In existing
                If existingRow Is Nothing Then Continue For
                Dim row = CopyImportRow(existingRow)
                Try
                    ' The stored E.164 value is preferred and the original phone is the fallback.
                    ' The normalized result replaces RecipientE164 on the copied row.
                    row.RecipientE164 = VelratoWhatsAppE164.Normalize(If(String.IsNullOrWhiteSpace(row.RecipientE164), row.OriginalPhone, row.RecipientE164))
                Catch ex As ArgumentException
                    Reject(row, "رقم غير صالح", result)
                    Continue For
                End Try
                ' HashSet.Add returns False for a number already seen, so a single call both
                ' checks and records the number.
                If Not seen.Add(row.RecipientE164) Then
                    Reject(row, "رقم مكرر", result)
                    Continue For
                End If
                If row.PhoneVerificationState = SilaWhatsAppPhoneVerificationState.NotOnWhatsApp Then
                    row.Selected = False
                    row.IsEligible = False
                    row.ExclusionReason = "غير موجود على واتساب"
                Else
                    ' A surviving existing row is marked eligible again and any earlier exclusion
                    ' reason is cleared, whatever it was before this import.
                    row.IsEligible = True
                    row.ExclusionReason = String.Empty
                End If
                result.Rows.Add(row)
            Next
        End If

        ' A null inputs sequence is treated as empty, so Merge with no inputs only rechecks the
        ' existing rows.
        For Each item In If(inputs, Enumerable.Empty(Of VelratoWhatsAppImportInput)())
            Dim row As New VelratoWhatsAppImportRow() With {
                .AccountId = If(item Is Nothing, 0, item.AccountId),
                .Name = If(item Is Nothing, String.Empty, If(item.Name, String.Empty).Trim()),
                .OriginalPhone = If(item Is Nothing, String.Empty, If(item.Phone, String.Empty).Trim()),
                .ImportedConsentStatus = If(item Is Nothing, String.Empty, If(item.ConsentStatus, String.Empty).Trim()),
                .Selected = item IsNot Nothing AndAlso item.Selected
            }
            Try
                row.RecipientE164 = VelratoWhatsAppE164.Normalize(row.OriginalPhone)
            Catch ex As ArgumentException
                Reject(row, "رقم غير صالح", result)
                Continue For
            End Try
            ' Example: if an existing row holds +15551234567 and an input normalizes to the same
            ' number, the input is rejected as a duplicate and the existing row is kept.
            If Not seen.Add(row.RecipientE164) Then
                Reject(row, "رقم مكرر", result)
            Else
                row.IsEligible = True
                row.ExclusionReason = String.Empty
                result.Rows.Add(row)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Keeps copies of unselected rows in their original order; selected rows and nulls are
    ''' dropped.
    ''' </summary>
    Public Shared Function RemoveSelectedRecipients(rows As IEnumerable(Of VelratoWhatsAppImportRow)) As List(Of VelratoWhatsAppImportRow)
        Dim retained As New List(Of VelratoWhatsAppImportRow)()
        For Each row In If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)())
            If row Is Nothing OrElse Not row.Selected Then
                If row IsNot Nothing Then retained.Add(CopyImportRow(row))
            End If
        Next
        Return retained
    End Function

    ''' <summary>
    ''' A null summary yields counters left at their defaults. Otherwise each count is copied field
    ''' by field, so a new status count must be added here as well.
    ''' </summary>
    Public Shared Function BuildBatchCounters(summary As VelratoWhatsAppBatchSummary) As VelratoWhatsAppBatchCounters
        If summary Is Nothing Then Return New VelratoWhatsAppBatchCounters()
        Return New VelratoWhatsAppBatchCounters() With {
            .TotalCount = summary.TotalCount,
            .PendingCount = summary.PendingCount,
            .ClaimedCount = summary.ClaimedCount,
            .UploadingCount = summary.UploadingCount,
            .SendingCount = summary.SendingCount,
            .AcceptedCount = summary.AcceptedCount,
            .FailedCount = summary.FailedCount,
            .UnknownOutcomeCount = summary.UnknownOutcomeCount,
            .CancelledCount = summary.CancelledCount
        }
    End Function

    ''' <summary>
    ''' Returns a copy with the new state. NotOnWhatsApp deselects the row and excludes it with a
    ''' reason. Any other state marks the row eligible again, but clears the reason only when it was
    ''' the not-on-WhatsApp text; other reasons are left as they are. Selection is never turned back
    ''' on here.
    ''' </summary>
    Public Shared Function ApplyPhoneVerificationState(
        row As VelratoWhatsAppImportRow,
        state As SilaWhatsAppPhoneVerificationState) As VelratoWhatsAppImportRow
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))
        Dim updated = CopyImportRow(row)
        updated.PhoneVerificationState = state
        If state = SilaWhatsAppPhoneVerificationState.NotOnWhatsApp Then
            updated.Selected = False
            updated.IsEligible = False
            updated.ExclusionReason = "غير موجود على واتساب"
        Else
            updated.IsEligible = True
            If String.Equals(updated.ExclusionReason, "غير موجود على واتساب", StringComparison.Ordinal) Then
                updated.ExclusionReason = String.Empty
            End If
        End If
        Return updated
    End Function

    ''' <summary>
    ''' Returns an empty string when validation is off or every selected, eligible row is
    ''' OnWhatsApp. Otherwise it returns the code for the first such row in sequence that is not, so
    ''' one unverified row blocks the whole batch. Unselected and excluded rows are never checked.
    ''' </summary>
    Public Shared Function ValidateBatchVerification(
        rows As IEnumerable(Of VelratoWhatsAppImportRow),
        validateNumbers As Boolean) As String
        If Not validateNumbers Then Return String.Empty
        For Each row In If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)())
            If row Is Nothing OrElse Not row.Selected OrElse Not row.IsEligible Then Continue For
            Select Case row.PhoneVerificationState
                ' OnWhatsApp passes without a code, and the loop moves on to the next row.
                Case SilaWhatsAppPhoneVerificationState.OnWhatsApp
                Case SilaWhatsAppPhoneVerificationState.NotOnWhatsApp
                    Return "WA_PHONE_NOT_ON_WHATSAPP"
                Case SilaWhatsAppPhoneVerificationState.Unverified
                    Return "WA_PHONE_VERIFICATION_UNVERIFIED"
                ' Any state not matched above, such as a never-checked number, asks for
                ' verification instead of passing.
                Case Else
                    Return "WA_PHONE_VERIFICATION_REQUIRED"
            End Select
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Guards against applying a late verification result. The result is rejected while closing,
    ''' when the generation has moved on, or when the two recipients differ after E.164
    ''' normalization. Any normalization failure also counts as not current instead of propagating.
    ''' </summary>
    Public Shared Function IsVerificationResultCurrent(
        expectedGeneration As Long,
        currentGeneration As Long,
        expectedRecipient As String,
        currentRecipient As String,
        isClosing As Boolean) As Boolean
        If isClosing OrElse expectedGeneration <> currentGeneration Then Return False
        Try
            Return String.Equals(
                VelratoWhatsAppE164.Normalize(expectedRecipient),
                VelratoWhatsAppE164.Normalize(currentRecipient),
                StringComparison.Ordinal)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stricter check for bulk results. Both rows must exist and share a non-empty ImportRowId and
    ''' the same positive AccountId, and both must still be selected and eligible, before the
    ''' recipient comparison runs. Rows with account id 0 therefore never accept a bulk result.
    ''' </summary>
    Public Shared Function CanApplyBulkVerificationResult(
        expectedRow As VelratoWhatsAppImportRow,
        currentRow As VelratoWhatsAppImportRow,
        expectedGeneration As Long,
        currentGeneration As Long,
        isClosing As Boolean) As Boolean
        If expectedRow Is Nothing OrElse currentRow Is Nothing OrElse isClosing OrElse
           expectedGeneration <> currentGeneration Then Return False
        If expectedRow.ImportRowId = Guid.Empty OrElse expectedRow.ImportRowId <> currentRow.ImportRowId Then Return False
        If expectedRow.AccountId <= 0 OrElse expectedRow.AccountId <> currentRow.AccountId Then Return False
        If Not expectedRow.Selected OrElse Not expectedRow.IsEligible OrElse
           Not currentRow.Selected OrElse Not currentRow.IsEligible Then Return False
        ' isClosing and the generations were already checked above, so False is passed to let this
        ' call decide on the recipient alone.
        Return IsVerificationResultCurrent(
            expectedGeneration,
            currentGeneration,
            expectedRow.RecipientE164,
            currentRow.RecipientE164,
            False)
    End Function

    ''' <summary>
    ''' Produces a 64-character lowercase SHA-256 hex digest of the draft. Any change to account,
    ''' normalized recipient, exact message text, trimmed kind, verification flags or attachment
    ''' content gives a new value. The message is not trimmed, so a trailing space changes the
    ''' fingerprint. Account ids of zero or less and numbers that fail normalization throw.
    ''' </summary>
    Public Shared Function BuildIndividualDraftFingerprint(
        accountId As Long,
        recipient As String,
        messageText As String,
        attachment As SilaWhatsAppOutboxAttachment,
        selectedKind As String,
        verificationRequired As Boolean,
        verificationState As SilaWhatsAppPhoneVerificationState) As String
        If accountId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(accountId))

        Using stream As New MemoryStream()
            ' leaveOpen keeps the MemoryStream usable after the writer is disposed, so it can be
            ' rewound and hashed below.
            Using writer As New BinaryWriter(stream, Encoding.UTF8, leaveOpen:=True)
                ' The leading tag keeps an individual fingerprint from matching a batch
                ' fingerprint built from the same bytes.
                WriteCanonicalText(writer, "SILA-WA-INDIVIDUAL-FINGERPRINT-V1")
                ' BinaryWriter writes the Long as 8 bytes, and Booleans as 1 byte. Changing a
                ' field's type or the order of writes changes every fingerprint.
                writer.Write(accountId)
                WriteCanonicalText(writer, VelratoWhatsAppE164.Normalize(recipient))
                WriteCanonicalText(writer, If(messageText, String.Empty))
                WriteCanonicalText(writer, If(selectedKind, String.Empty).Trim())
                writer.Write(verificationRequired)
                writer.Write(CInt(verificationState))
                writer.Write(attachment IsNot Nothing)
                If attachment IsNot Nothing Then
                    ' The fingerprint needs the actual bytes, so an attachment described only by
                    ' metadata is refused instead of being hashed as if empty.
                    If attachment.TemporaryBytes Is Nothing Then
                        Throw New InvalidOperationException("WA_ATTACHMENT_SNAPSHOT_REQUIRED")
                    End If
                    Dim actualSize = CLng(attachment.TemporaryBytes.Length)
                    ' The declared size, and the actual size when one is recorded, must both equal
                    ' the byte count, so stale metadata cannot be carried into the fingerprint.
                    If attachment.SizeBytes <> actualSize OrElse
                        (attachment.ActualSizeBytes.HasValue AndAlso
                         attachment.ActualSizeBytes.Value <> actualSize) Then
                        Throw New InvalidOperationException("WA_ATTACHMENT_SIZE_MISMATCH")
                    End If
                    WriteCanonicalText(writer, If(attachment.AttachmentKind, String.Empty))
                    WriteCanonicalText(writer, If(attachment.SafeFileName, String.Empty))
                    WriteCanonicalText(writer, If(attachment.MimeType, String.Empty))
                    writer.Write(actualSize)
                    Using sha = SHA256.Create()
                        ' The content is hashed first and only its 32-byte digest is written,
                        ' which keeps the buffer small for large files.
                        WriteCanonicalBytes(writer, sha.ComputeHash(attachment.TemporaryBytes))
                    End Using
                End If
                ' Flush pushes any buffered bytes into the stream before it is rewound and hashed.
                writer.Flush()
            End Using
            stream.Position = 0
            Using sha = SHA256.Create()
                Return ToLowerHex(sha.ComputeHash(stream))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Hashes what a batch would send: the selected, eligible rows in their given order, with each
    ''' normalized number and verification state, then the message, the attachment and the sending
    ''' options. Names and account ids are not included, so renaming a recipient keeps the
    ''' fingerprint, while reordering rows changes it. Null options throw.
    ''' </summary>
    Public Shared Function BuildBatchFingerprint(
        rows As IEnumerable(Of VelratoWhatsAppImportRow),
        messageText As String,
        attachment As SilaWhatsAppOutboxAttachment,
        options As VelratoWhatsAppBatchOptions) As String
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))

        Dim sendable = If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)()) _
            .Where(Function(row) row IsNot Nothing AndAlso row.Selected AndAlso row.IsEligible) _
            .ToList()
        Using stream As New MemoryStream()
            Using writer As New BinaryWriter(stream, Encoding.UTF8, leaveOpen:=True)
                WriteCanonicalText(writer, "SILA-WA-BATCH-FINGERPRINT-V1")
                ' The count goes before the rows, so dropping a row cannot be hidden by other
                ' fields shifting into its place.
                writer.Write(sendable.Count)
                For Each row In sendable
                    WriteCanonicalText(writer, VelratoWhatsAppE164.Normalize(row.RecipientE164))
                    writer.Write(CInt(row.PhoneVerificationState))
                Next
                WriteCanonicalText(writer, If(messageText, String.Empty))
                writer.Write(attachment IsNot Nothing)
                If attachment IsNot Nothing Then
                    If attachment.TemporaryBytes Is Nothing Then
                        Throw New InvalidOperationException("WA_ATTACHMENT_SNAPSHOT_REQUIRED")
                    End If
                    Dim actualSize = CLng(attachment.TemporaryBytes.Length)
                    If attachment.SizeBytes <> actualSize OrElse
                        (attachment.ActualSizeBytes.HasValue AndAlso
                         attachment.ActualSizeBytes.Value <> actualSize) Then
                        Throw New InvalidOperationException("WA_ATTACHMENT_SIZE_MISMATCH")
                    End If
                    WriteCanonicalText(writer, If(attachment.AttachmentKind, String.Empty))
                    WriteCanonicalText(writer, If(attachment.SafeFileName, String.Empty))
                    WriteCanonicalText(writer, If(attachment.MimeType, String.Empty))
                    writer.Write(actualSize)
                    Using sha = SHA256.Create()
                        WriteCanonicalBytes(writer, sha.ComputeHash(attachment.TemporaryBytes))
                    End Using
                End If
                writer.Write(options.ValidateNumbers)
                writer.Write(options.RetryDefiniteFailures)
                writer.Write(options.DelayMinSeconds)
                writer.Write(options.DelayMaxSeconds)
                ' Nullable options are written with a presence flag, so an unset pause and a pause
                ' of 0 hash differently.
                WriteCanonicalNullableInteger(writer, options.PauseEveryCount)
                WriteCanonicalNullableInteger(writer, options.PauseMinSeconds)
                WriteCanonicalNullableInteger(writer, options.PauseMaxSeconds)
                writer.Flush()
            End Using
            stream.Position = 0
            Using sha = SHA256.Create()
                Return ToLowerHex(sha.ComputeHash(stream))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Null is written the same as an empty string.
    ''' </summary>
    Private Shared Sub WriteCanonicalText(writer As BinaryWriter, value As String)
        WriteCanonicalBytes(writer, Encoding.UTF8.GetBytes(If(value, String.Empty)))
    End Sub

    ''' <summary>
    ''' BinaryWriter.Write on a byte array writes no length, so the 4-byte length prefix is added
    ''' here. Without it, "ab" then "c" and "a" then "bc" would hash the same.
    ''' </summary>
    Private Shared Sub WriteCanonicalBytes(writer As BinaryWriter, value As Byte())
        Dim safeValue = If(value, New Byte() {})
        writer.Write(safeValue.Length)
        writer.Write(safeValue)
    End Sub

    Private Shared Sub WriteCanonicalNullableInteger(writer As BinaryWriter, value As Integer?)
        writer.Write(value.HasValue)
        If value.HasValue Then writer.Write(value.Value)
    End Sub

    ''' <summary>
    ''' Two lowercase hex characters per byte, using the invariant culture, so a 32-byte SHA-256
    ''' digest becomes 64 characters.
    ''' </summary>
    Private Shared Function ToLowerHex(value As Byte()) As String
        Dim builder As New StringBuilder(value.Length * 2)
        For Each item In value
            builder.Append(item.ToString("x2", CultureInfo.InvariantCulture))
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Copies only display and status fields into export rows, mapping nulls to empty strings and
    ''' skipping null rows. The original phone, consent, account id and exclusion reason are not
    ''' carried over.
    ''' </summary>
    Public Shared Function BuildSafeExportRows(
        rows As IEnumerable(Of VelratoWhatsAppImportRow)) As List(Of VelratoWhatsAppSafeExportRow)
        Dim exportRows As New List(Of VelratoWhatsAppSafeExportRow)()
        For Each row In If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)())
            If row IsNot Nothing Then
                exportRows.Add(New VelratoWhatsAppSafeExportRow() With {
                    .Name = If(row.Name, String.Empty),
                    .E164 = If(row.RecipientE164, String.Empty),
                    .Eligibility = row.IsEligible,
                    .PhoneVerificationState = row.PhoneVerificationState,
                    .JobStatus = If(row.JobStatus, String.Empty),
                    .ProviderStatus = If(row.ProviderStatus, String.Empty),
                    .DiagnosticCode = If(row.DiagnosticCode, String.Empty)
                })
            End If
        Next
        Return exportRows
    End Function

    ''' <summary>
    ''' The command must exist with a non-empty id and options are required. Up to sampleLimit
    ''' selected, eligible rows are taken as samples in order; 0 gives an empty list. The message
    ''' and attachment identity come from the command.
    ''' </summary>
    Public Shared Function BuildBatchPreview(
        command As VelratoWhatsAppCommandPreview,
        summary As VelratoWhatsAppBatchSummary,
        rows As IEnumerable(Of VelratoWhatsAppImportRow),
        options As VelratoWhatsAppBatchOptions,
        sampleLimit As Integer) As VelratoWhatsAppBatchPreviewModel
        If command Is Nothing OrElse command.CommandId = Guid.Empty Then
            Throw New ArgumentException("WA_PREVIEW_REQUIRED", NameOf(command))
        End If
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
        If sampleLimit < 0 Then Throw New ArgumentOutOfRangeException(NameOf(sampleLimit))

        Dim samples As New List(Of VelratoWhatsAppBatchPreviewRecipient)()
        For Each row In If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)())
            If row Is Nothing OrElse Not row.Selected OrElse Not row.IsEligible Then Continue For
            ' The limit is checked before adding, and the loop exits at the limit instead of
            ' scanning the remaining rows.
            If samples.Count >= sampleLimit Then Exit For
            samples.Add(New VelratoWhatsAppBatchPreviewRecipient(row.Name, row.RecipientE164))
        Next

        Return New VelratoWhatsAppBatchPreviewModel(
            command.CommandId,
            command.MessageText,
            command.AttachmentIdentity,
            BuildBatchCounters(summary),
            samples,
            options)
    End Function

    ''' <summary>
    ''' Same as the overload above, but the message and attachment identity are passed in
    ''' separately, with nulls as empty strings. The options must belong to this command: a BatchId
    ''' different from the command id throws.
    ''' </summary>
    Public Shared Function BuildBatchPreview(
        command As VelratoWhatsAppBatchCommandPreview,
        messageText As String,
        attachmentIdentity As String,
        summary As VelratoWhatsAppBatchSummary,
        rows As IEnumerable(Of VelratoWhatsAppImportRow),
        options As VelratoWhatsAppBatchOptions,
        sampleLimit As Integer) As VelratoWhatsAppBatchPreviewModel
        If command Is Nothing OrElse command.CommandId = Guid.Empty Then
            Throw New ArgumentException("WA_PREVIEW_REQUIRED", NameOf(command))
        End If
        If options Is Nothing Then Throw New ArgumentNullException(NameOf(options))
        If options.BatchId <> command.CommandId Then
            Throw New InvalidOperationException("WA_BATCH_COMMAND_MISMATCH")
        End If
        If sampleLimit < 0 Then Throw New ArgumentOutOfRangeException(NameOf(sampleLimit))

        Dim samples As New List(Of VelratoWhatsAppBatchPreviewRecipient)()
        For Each row In If(rows, Enumerable.Empty(Of VelratoWhatsAppImportRow)())
            If row Is Nothing OrElse Not row.Selected OrElse Not row.IsEligible Then Continue For
            If samples.Count >= sampleLimit Then Exit For
            samples.Add(New VelratoWhatsAppBatchPreviewRecipient(row.Name, row.RecipientE164))
        Next

        Return New VelratoWhatsAppBatchPreviewModel(
            command.CommandId,
            If(messageText, String.Empty),
            If(attachmentIdentity, String.Empty),
            BuildBatchCounters(summary),
            samples,
            options)
    End Function

    ''' <summary>
    ''' Matching is exact and case-sensitive after trimming, so "consented" in lower case shows the
    ''' unknown label.
    ''' </summary>
    Public Shared Function ConsentStatusText(status As String) As String
        Select Case If(status, String.Empty).Trim()
            Case "Consented" : Return "موافق"
            Case "Stopped" : Return "موقوف"
            Case Else : Return "غير معروف"
        End Select
    End Function

    ''' <summary>
    ''' Any state not listed falls to the "not checked" label.
    ''' </summary>
    Public Shared Function PhoneVerificationStateText(state As SilaWhatsAppPhoneVerificationState) As String
        Select Case state
            Case SilaWhatsAppPhoneVerificationState.OnWhatsApp : Return "موجود على واتساب"
            Case SilaWhatsAppPhoneVerificationState.NotOnWhatsApp : Return "غير موجود على واتساب"
            Case SilaWhatsAppPhoneVerificationState.Unverified : Return "غير موثق"
            Case Else : Return "لم يتم التحقق"
        End Select
    End Function

    ''' <summary>
    ''' Nulls count toward the total, so they land in ExcludedOrUnselectedCount. Example: five
    ''' entries, one of them null and three selected and eligible, give 3 and 2. Explicit
    ''' confirmation is required whenever at least one row would be sent.
    ''' </summary>
    Public Shared Function BuildReviewSummary(rows As IEnumerable(Of VelratoWhatsAppImportRow)) As VelratoWhatsAppBulkReviewSummary
        Dim total As Integer
        Dim eligibleSelected As Integer
        If rows IsNot Nothing Then
            For Each row In rows
                total += 1
                If row IsNot Nothing AndAlso row.IsEligible AndAlso row.Selected Then eligibleSelected += 1
            Next
        End If
        Return New VelratoWhatsAppBulkReviewSummary() With {
            .EligibleSelectedCount = eligibleSelected,
            .ExcludedOrUnselectedCount = total - eligibleSelected,
            .RequiresExplicitConfirmation = eligibleSelected > 0
        }
    End Function

    ''' <summary>
    ''' Checks an attachment from its file name and size alone, before the bytes are read. Returns
    ''' an empty string when it is accepted, or a diagnostic code otherwise. A blank name or a
    ''' negative size gives the missing code.
    ''' </summary>
    Public Shared Function ValidateAttachment(
        fileName As String,
        sizeBytes As Long,
        Optional selectedKind As String = Nothing) As String
        If String.IsNullOrWhiteSpace(fileName) OrElse sizeBytes < 0 Then Return "WA_ATTACHMENT_MISSING"
        ' The extension is lowercased, so Photo.JPG resolves to the Image kind and image/jpeg.
        Dim extension = Path.GetExtension(fileName).ToLowerInvariant()
        Dim attachment As New SilaWhatsAppOutboxAttachment() With {
            .SafeFileName = Path.GetFileName(fileName),
            .SizeBytes = sizeBytes,
            .ActualSizeBytes = sizeBytes,
            .TemporaryBytes = Nothing
        }
        Dim explicitKind = NormalizeAttachmentKindSelection(selectedKind)
        If String.Equals(explicitKind, "Auto", StringComparison.Ordinal) Then
            explicitKind = DefaultKindForExtension(extension)
        End If
        attachment.AttachmentKind = explicitKind
        ' The MIME type always comes from the extension, even when a kind was picked explicitly.
        ' An unknown extension is therefore refused whatever kind was chosen.
        attachment.MimeType = DefaultMimeForExtension(extension)
        If String.IsNullOrWhiteSpace(attachment.AttachmentKind) OrElse String.IsNullOrWhiteSpace(attachment.MimeType) Then
            Return "WA_ATTACHMENT_KIND_NOT_ALLOWED"
        End If
        ' A null answer from the policy check is turned into an empty string, which means
        ' accepted.
        Return If(VelratoWhatsAppAttachmentPolicy.ValidateMetadata(attachment), String.Empty)
    End Function

    ''' <summary>
    ''' Builds the attachment around the caller's array: TemporaryBytes holds the same array
    ''' reference, so later changes to it show up in the attachment and its fingerprint. Both sizes
    ''' come from the content length. A policy failure throws with the policy's code as the message.
    ''' The MIME type is the caller's, trimmed, and is not derived here.
    ''' </summary>
    Public Shared Function BuildAttachment(
        fileName As String,
        mimeType As String,
        content As Byte(),
        selectedKind As String) As SilaWhatsAppOutboxAttachment
        If content Is Nothing Then Throw New InvalidOperationException("WA_ATTACHMENT_BYTES_MISSING")
        Dim resolvedKind = NormalizeAttachmentKindSelection(selectedKind)
        If String.Equals(resolvedKind, "Auto", StringComparison.Ordinal) Then
            resolvedKind = DefaultKindForExtension(Path.GetExtension(If(fileName, String.Empty)).ToLowerInvariant())
        End If
        Dim attachment As New SilaWhatsAppOutboxAttachment() With {.AttachmentKind = resolvedKind}
        attachment.SafeFileName = Path.GetFileName(If(fileName, String.Empty))
        attachment.MimeType = If(mimeType, String.Empty).Trim()
        attachment.TemporaryBytes = content
        attachment.SizeBytes = content.Length
        attachment.ActualSizeBytes = content.Length
        Dim problem = VelratoWhatsAppAttachmentPolicy.ValidateMetadata(attachment)
        If Not String.IsNullOrWhiteSpace(problem) Then Throw New InvalidOperationException(problem)
        Return attachment
    End Function

    ''' <summary>
    ''' Derives the MIME type and, for Auto, the kind from the extension, and refuses unknown
    ''' extensions before delegating. The delegate runs the kind through normalization again, which
    ''' leaves a canonical value unchanged.
    ''' </summary>
    Public Shared Function BuildAttachment(
        fileName As String,
        content As Byte(),
        selectedKind As String) As SilaWhatsAppOutboxAttachment
        Dim extension = Path.GetExtension(If(fileName, String.Empty)).ToLowerInvariant()
        Dim mime = DefaultMimeForExtension(extension)
        Dim kind = NormalizeAttachmentKindSelection(selectedKind)
        If String.Equals(kind, "Auto", StringComparison.Ordinal) Then
            kind = DefaultKindForExtension(extension)
        End If
        If String.IsNullOrWhiteSpace(mime) OrElse String.IsNullOrWhiteSpace(kind) Then
            Throw New InvalidOperationException("WA_ATTACHMENT_KIND_NOT_ALLOWED")
        End If
        Return BuildAttachment(fileName, mime, content, kind)
    End Function

    ''' <summary>
    ''' Maps English names case-insensitively, and Arabic labels for auto, image and document, to
    ''' canonical kinds; blank means Auto. Video, Audio and Sticker have only English forms here. An
    ''' unrecognized value is returned trimmed but otherwise unchanged, and the attachment policy
    ''' check further on decides whether it is allowed.
    ''' </summary>
    Public Shared Function NormalizeAttachmentKindSelection(selectedKind As String) As String
        Dim value = If(selectedKind, String.Empty).Trim()
        If value.Length = 0 OrElse
           String.Equals(value, "Auto", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(value, "تلقائي", StringComparison.Ordinal) Then Return "Auto"
        If String.Equals(value, "Image", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(value, "صورة", StringComparison.Ordinal) Then Return "Image"
        If String.Equals(value, "Document", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(value, "مستند", StringComparison.Ordinal) Then Return "Document"
        If String.Equals(value, "Video", StringComparison.OrdinalIgnoreCase) Then Return "Video"
        If String.Equals(value, "Audio", StringComparison.OrdinalIgnoreCase) Then Return "Audio"
        If String.Equals(value, "Sticker", StringComparison.OrdinalIgnoreCase) Then Return "Sticker"
        Return value
    End Function

    ''' <summary>
    ''' Expects a lowercased extension including the dot. No extension maps to Sticker, so that kind
    ''' is reached only by explicit selection.
    ''' </summary>
    Private Shared Function DefaultKindForExtension(extension As String) As String
        Select Case extension
            Case ".jpg", ".jpeg", ".png", ".gif", ".webp" : Return "Image"
            Case ".pdf", ".doc", ".docx", ".xls", ".xlsx", ".txt", ".csv" : Return "Document"
            Case ".mp4" : Return "Video"
            Case ".mp3", ".m4a" : Return "Audio"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Covers the same fifteen extensions as DefaultKindForExtension. With Auto selection, the kind
    ''' and the MIME type are therefore either both set or both empty.
    ''' </summary>
    Private Shared Function DefaultMimeForExtension(extension As String) As String
        Select Case extension
            Case ".jpg", ".jpeg" : Return "image/jpeg"
            Case ".png" : Return "image/png"
            Case ".gif" : Return "image/gif"
            Case ".webp" : Return "image/webp"
            Case ".pdf" : Return "application/pdf"
            Case ".doc" : Return "application/msword"
            Case ".docx" : Return "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
            Case ".xls" : Return "application/vnd.ms-excel"
            Case ".xlsx" : Return "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
            Case ".txt" : Return "text/plain"
            Case ".csv" : Return "text/csv"
            Case ".mp4" : Return "video/mp4"
            Case ".mp3" : Return "audio/mpeg"
            Case ".m4a" : Return "audio/mp4"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' New automation rules start disabled, so a rule does nothing until it is enabled explicitly.
    ''' </summary>
    Public Shared Function CreateNewRuleDraft() As VelratoWhatsAppAutomationRuleDraft
        Return New VelratoWhatsAppAutomationRuleDraft() With {.IsEnabled = False}
    End Function

    ''' <summary>
    ''' Maps each job status to an Arabic label; an unlisted value gets the "unknown" label instead
    ''' of throwing.
    ''' </summary>
    Public Shared Function JobStatusText(status As VelratoWhatsAppJobStatus) As String
        Select Case status
            Case VelratoWhatsAppJobStatus.Pending : Return "قيد الانتظار"
            Case VelratoWhatsAppJobStatus.Claimed : Return "محجوزة للمعالجة"
            Case VelratoWhatsAppJobStatus.Uploading : Return "جاري رفع المرفق"
            Case VelratoWhatsAppJobStatus.Sending : Return "جاري الإرسال"
            Case VelratoWhatsAppJobStatus.Accepted : Return "مقبولة للإرسال"
            Case VelratoWhatsAppJobStatus.Failed : Return "فشلت"
            Case VelratoWhatsAppJobStatus.UnknownOutcome : Return "تحتاج مراجعة"
            Case VelratoWhatsAppJobStatus.Cancelled : Return "ملغاة"
            Case Else : Return "غير معروفة"
        End Select
    End Function

    ''' <summary>
    ''' Maps each session status to an Arabic label; unlisted values fall to "unknown".
    ''' </summary>
    Public Shared Function SessionStatusText(status As SilaWhatsAppSessionStatus) As String
        Select Case status
            Case SilaWhatsAppSessionStatus.Connecting : Return "جاري الاتصال"
            Case SilaWhatsAppSessionStatus.Connected : Return "متصلة"
            Case SilaWhatsAppSessionStatus.Disconnected : Return "غير متصلة"
            Case SilaWhatsAppSessionStatus.NeedScan : Return "بانتظار مسح QR"
            Case SilaWhatsAppSessionStatus.NeedPasskey : Return "بانتظار رمز الربط"
            Case SilaWhatsAppSessionStatus.LoggedOut : Return "تم تسجيل الخروج"
            Case SilaWhatsAppSessionStatus.Expired : Return "الجلسة منتهية"
            Case Else : Return "غير معروفة"
        End Select
    End Function

    ''' <summary>
    ''' A missing delegate makes the returned task fault with ArgumentNullException, because the
    ''' method is Async. Normalization runs inside the Try, so an invalid number, a thrown exception
    ''' or a null result all become Unverified. Only a result that answers yes or no gives a
    ''' definite state.
    ''' </summary>
    Public Shared Async Function VerifyPhoneAsync(
        recipient As String,
        verify As Func(Of String, Task(Of SilaWhatsAppPhoneVerificationResult))) As Task(Of SilaWhatsAppPhoneVerificationState)
        If verify Is Nothing Then Throw New ArgumentNullException(NameOf(verify))
        Try
            ' ConfigureAwait(False) lets the rest run on any thread, so callers that touch the UI
            ' must switch back themselves.
            Dim result = Await verify(VelratoWhatsAppE164.Normalize(recipient)).ConfigureAwait(False)
            If result Is Nothing Then Return SilaWhatsAppPhoneVerificationState.Unverified
            Return If(result.Exists, SilaWhatsAppPhoneVerificationState.OnWhatsApp, SilaWhatsAppPhoneVerificationState.NotOnWhatsApp)
        Catch ex As Exception
            Return SilaWhatsAppPhoneVerificationState.Unverified
        End Try
    End Function

    Private Shared Function Denied(code As String, message As String) As VelratoWhatsAppCenterAccessResult
        Return New VelratoWhatsAppCenterAccessResult With {.Allowed = False, .DiagnosticCode = code, .UserMessageArabic = message}
    End Function

    ''' <summary>
    ''' Changes the row it is given and lists it only in RejectedRows, never in Rows.
    ''' </summary>
    Private Shared Sub Reject(row As VelratoWhatsAppImportRow, reason As String, result As VelratoWhatsAppImportResult)
        row.IsEligible = False
        row.ExclusionReason = reason
        result.RejectedRows.Add(row)
    End Sub

    ''' <summary>
    ''' Builds a new row with every field copied; callers must filter out nulls first. A field added
    ''' to the row type must also be added here, or copies will silently reset it.
    ''' </summary>
    Private Shared Function CopyImportRow(source As VelratoWhatsAppImportRow) As VelratoWhatsAppImportRow
        Return New VelratoWhatsAppImportRow() With {
            .ImportRowId = source.ImportRowId,
            .AccountId = source.AccountId,
            .Name = source.Name,
            .OriginalPhone = source.OriginalPhone,
            .RecipientE164 = source.RecipientE164,
            .ImportedConsentStatus = source.ImportedConsentStatus,
            .ConsentStatus = source.ConsentStatus,
            .Selected = source.Selected,
            .IsEligible = source.IsEligible,
            .ExclusionReason = source.ExclusionReason,
            .PhoneVerificationState = source.PhoneVerificationState,
            .EnqueueOutcome = source.EnqueueOutcome,
            .JobStatus = source.JobStatus,
            .ProviderStatus = source.ProviderStatus,
            .DiagnosticCode = source.DiagnosticCode
        }
    End Function
End Class
