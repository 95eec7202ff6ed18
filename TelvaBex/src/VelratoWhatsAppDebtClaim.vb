' CreatePreview turns raw claim inputs into an immutable preview with a new command id, giving
' each row a normalized recipient and a durable identity. Prepare then sorts the preview rows into
' eligible and excluded outcomes, and the overloads that take raw rows build a preview first. An
' optional consent reader afterwards moves eligible claims whose consent reads "Stopped" into the
' excluded list. Each outcome carries the preview's command id as its batch id, plus a request id
' hashed from that command id and the durable id. Preparing the same preview twice therefore
' yields the same request ids, while a new preview yields new ones.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Result of one Prepare call. Eligible and Excluded keep the order of the preview rows; rows
''' excluded for a Stopped consent follow the other excluded rows.
''' </summary>
Public NotInheritable Class VelratoWhatsAppDebtPreparation
    ''' <summary>
    ''' Prepare fills both lists in preview row order, and the consent step changes them in place.
    ''' </summary>
    Public Property Eligible As New List(Of SilaWhatsAppDebtClaimOutcome)
    Public Property Excluded As New List(Of SilaWhatsAppDebtClaimOutcome)

    Public ReadOnly Property BatchIds As IEnumerable(Of Guid)
        Get
            ' The sequence is evaluated lazily over Eligible, so it reflects later changes to that
            ' list. Every item repeats the same value, the preview's command id.
            Return Eligible.Select(Function(item) item.BatchId)
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWhatsAppDebtPreviewRow
    Friend Sub New(durableId As String, name As String, recipientE164 As String, message As String,
            accountId As Long, phoneIsValid As Boolean, rowSequence As Integer,
            identityWasExplicit As Boolean, duplicateIdentity As Boolean)
        Me.DurableId = durableId
        Me.Name = name
        Me.RecipientE164 = recipientE164
        Me.Message = message
        Me.AccountId = accountId
        Me.PhoneIsValid = phoneIsValid
        Me.RowSequence = rowSequence
        Me.IdentityWasExplicit = identityWasExplicit
        Me.DuplicateIdentity = duplicateIdentity
    End Sub

    Public ReadOnly Property DurableId As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property RecipientE164 As String
    Public ReadOnly Property Message As String
    Public ReadOnly Property AccountId As Long
    Friend ReadOnly Property PhoneIsValid As Boolean
    ''' <summary>
    ''' Counts every input element, including skipped Nothing entries, so it is the position in the
    ''' input rather than the index in Rows.
    ''' </summary>
    Friend ReadOnly Property RowSequence As Integer
    Friend ReadOnly Property IdentityWasExplicit As Boolean
    ''' <summary>
    ''' True only for explicit durable ids that occur more than once in the input; every occurrence
    ''' is flagged, including the first.
    ''' </summary>
    Friend ReadOnly Property DuplicateIdentity As Boolean
End Class

Public NotInheritable Class VelratoWhatsAppDebtPreview
    Friend Sub New(commandId As Guid, rows As IList(Of VelratoWhatsAppDebtPreviewRow))
        If commandId = Guid.Empty Then Throw New ArgumentException("A command id is required.", NameOf(commandId))
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))

        Me.CommandId = commandId
        ' The rows are copied into a new list, so later changes to the caller's list do not alter
        ' the preview.
        Me.Rows = New ObjectModel.ReadOnlyCollection(Of VelratoWhatsAppDebtPreviewRow)(New List(Of VelratoWhatsAppDebtPreviewRow)(rows))
    End Sub

    Public ReadOnly Property CommandId As Guid
    Public ReadOnly Property Rows As IReadOnlyList(Of VelratoWhatsAppDebtPreviewRow)
End Class

Public NotInheritable Class VelratoWhatsAppDebtClaimService
    Private Sub New()
    End Sub

    Public Shared Function Prepare(rows As IEnumerable(Of SilaWhatsAppDebtClaimInput),
                                   consentReader As Func(Of String, String)) As VelratoWhatsAppDebtPreparation
        ' Adapts a recipient-only reader by ignoring the account id. A Nothing reader stays
        ' Nothing, which skips the consent check.
        Return Prepare(CreatePreview(rows), If(consentReader Is Nothing, Nothing, New Func(Of String, Long, String)(Function(recipient, accountId) consentReader(recipient))))
    End Function

    Public Shared Function Prepare(rows As IEnumerable(Of SilaWhatsAppDebtClaimInput),
                                   consentReader As Func(Of String, Long, String)) As VelratoWhatsAppDebtPreparation
        Return Prepare(CreatePreview(rows), consentReader)
    End Function

    Public Shared Function Prepare(rows As IEnumerable(Of SilaWhatsAppDebtClaimInput)) As VelratoWhatsAppDebtPreparation
        Return Prepare(CreatePreview(rows))
    End Function

    Public Shared Function CreatePreview(rows As IEnumerable(Of SilaWhatsAppDebtClaimInput)) As VelratoWhatsAppDebtPreview
        Dim normalized As New List(Of VelratoWhatsAppDebtPreviewRow)
        Dim durableIds As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        Dim rowSequence = 0
        ' A Nothing input is treated as empty, which gives a preview with no rows and an empty
        ' preparation.
        For Each row In If(rows, Enumerable.Empty(Of SilaWhatsAppDebtClaimInput)())
            If row Is Nothing Then
                ' A Nothing element is dropped but still advances the sequence. For example, with
                ' inputs [x, Nothing, y], row y gets sequence 2.
                rowSequence += 1
                Continue For
            End If

            Dim originalPhone = If(row.Phone, String.Empty).Trim()
            Dim recipient As String = Nothing
            Dim phoneIsValid As Boolean
            ' Normalize reports an invalid phone by throwing. Any exception marks the row invalid
            ' and leaves recipient as Nothing, and the row is still kept so Prepare can report it
            ' as InvalidPhone.
            Try
                recipient = VelratoWhatsAppE164.Normalize(originalPhone)
                phoneIsValid = True
            Catch
                phoneIsValid = False
            End Try

            Dim durableId = If(row.DurableId, String.Empty).Trim()
            Dim identityWasExplicit = durableId.Length > 0
            If Not identityWasExplicit Then
                Dim anonymousIdentity = If(phoneIsValid, recipient, originalPhone)
                ' Rows without an explicit id get a synthetic id such as "row:2:" plus the
                ' recipient, or the trimmed original phone when it is invalid. The sequence makes
                ' these ids unique, so they are never counted as duplicates.
                durableId = "row:" & rowSequence.ToString(CultureInfo.InvariantCulture) & ":" & anonymousIdentity
            ElseIf durableIds.ContainsKey(durableId) Then
                durableIds(durableId) += 1
            Else
                durableIds.Add(durableId, 1)
            End If

            normalized.Add(New VelratoWhatsAppDebtPreviewRow(durableId, If(row.Name, String.Empty), recipient, If(row.Message, String.Empty), row.AccountId,
                                                         phoneIsValid, rowSequence, identityWasExplicit, duplicateIdentity:=False))
            rowSequence += 1
        Next

        ' This second pass is needed because duplicate status is known only once every row has
        ' been counted. Rows are immutable, so each one is rebuilt with its final flag.
        Dim resolved As New List(Of VelratoWhatsAppDebtPreviewRow)(normalized.Count)
        For Each item In normalized
            Dim isDuplicateIdentity = item.IdentityWasExplicit AndAlso durableIds(item.DurableId) > 1
            resolved.Add(New VelratoWhatsAppDebtPreviewRow(item.DurableId, item.Name, item.RecipientE164, item.Message, item.AccountId,
                                                       item.PhoneIsValid, item.RowSequence, item.IdentityWasExplicit, isDuplicateIdentity))
        Next

        ' A new Guid is created on every call, so two previews of identical input get different
        ' batch ids and request ids.
        Return New VelratoWhatsAppDebtPreview(Guid.NewGuid(), resolved)
    End Function

    Public Shared Function Prepare(preview As VelratoWhatsAppDebtPreview,
                                   consentReader As Func(Of String, Long, String)) As VelratoWhatsAppDebtPreparation
        Dim prepared = Prepare(preview)
        ' A recipient whose stored consent is Stopped is excluded instead of queued.
        If consentReader IsNot Nothing Then
            ' The loop walks a snapshot because removing from Eligible while enumerating it would
            ' throw.
            For Each claim In prepared.Eligible.ToList()
                ' The reader is called once per eligible claim. Only an exact, case-sensitive
                ' "Stopped" excludes the claim; any other value, including Nothing, leaves it
                ' queued.
                If String.Equals(consentReader(claim.RecipientE164, claim.AccountId), "Stopped", StringComparison.Ordinal) Then
                    prepared.Eligible.Remove(claim)
                    claim.Outcome = "ConsentStopped"
                    ' Consent exclusions are appended after the rows Prepare excluded, in their
                    ' Eligible order.
                    prepared.Excluded.Add(claim)
                End If
            Next
        End If
        Return prepared
    End Function

    Public Shared Function Prepare(preview As VelratoWhatsAppDebtPreview) As VelratoWhatsAppDebtPreparation
        If preview Is Nothing OrElse preview.CommandId = Guid.Empty Then Throw New ArgumentException("A preview is required.", NameOf(preview))

        Dim prepared As New VelratoWhatsAppDebtPreparation
        ' A recipient is recorded only after the row passes the earlier checks. For example, rows
        ' A and B with distinct ids and the same valid phone give A as Queued and B as Duplicate.
        Dim seenRecipients As New HashSet(Of String)(StringComparer.Ordinal)
        For Each row In preview.Rows
            ' The check order matters. A row that has both a duplicate identity and an invalid
            ' phone is reported as DuplicateIdentity, and invalid phones never enter the recipient
            ' set.
            If row.DuplicateIdentity Then
                prepared.Excluded.Add(ToOutcome(row, preview.CommandId, "DuplicateIdentity"))
            ElseIf Not row.PhoneIsValid Then
                prepared.Excluded.Add(ToOutcome(row, preview.CommandId, "InvalidPhone"))
            ElseIf Not seenRecipients.Add(row.RecipientE164) Then
                prepared.Excluded.Add(ToOutcome(row, preview.CommandId, "Duplicate"))
            Else
                prepared.Eligible.Add(ToOutcome(row, preview.CommandId, "Queued"))
            End If
        Next

        Return prepared
    End Function

    Private Shared Function ToOutcome(row As VelratoWhatsAppDebtPreviewRow,
                                     previewCommandId As Guid,
                                     outcome As String) As SilaWhatsAppDebtClaimOutcome
        ' Copies of a duplicated identity would all hash to the same request id, so they get
        ' Guid.Empty instead.
        Dim requestId = If(row.DuplicateIdentity, Guid.Empty, DeriveDebtRequestId(previewCommandId, row.DurableId))
        Return New SilaWhatsAppDebtClaimOutcome With {
            .DurableId = row.DurableId,
            .Name = row.Name,
            .RecipientE164 = row.RecipientE164,
            .Message = row.Message,
            .AccountId = row.AccountId,
            .BatchId = previewCommandId,
            .RequestId = requestId,
            .Outcome = outcome
        }
    End Function

    Private Shared Function DeriveDebtRequestId(previewCommandId As Guid, durableIdentity As String) As Guid
        ' The "N" format writes the command id as 32 hex digits without hyphens, keeping the
        ' hashed text stable.
        Dim input = previewCommandId.ToString("N") & "|debt|" & durableIdentity
        Dim bytes As Byte()
        Using sha = SHA256.Create()
            bytes = sha.ComputeHash(Encoding.UTF8.GetBytes(input))
        End Using
        ' A 32-byte SHA-256 hash gives 64 lowercase hex characters, and only the first 32 of them
        ' are used below.
        Dim hex = BitConverter.ToString(bytes).Replace("-", String.Empty).ToLowerInvariant()
        ' The first 32 hex characters are grouped 8-4-4-4-12 and parsed in "D" format. The result
        ' is deterministic for a given command id and durable identity.
        Return Guid.ParseExact(hex.Substring(0, 8) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4) & "-" & hex.Substring(16, 4) & "-" & hex.Substring(20, 12), "D")
    End Function
End Class
