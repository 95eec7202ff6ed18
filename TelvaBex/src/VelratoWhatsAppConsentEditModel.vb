' Holds the editable state of one WhatsApp consent record and checks it before it is saved.
' HasRequiredValues accepts only the three known statuses and requires a RowVersion for records
' that are not new. When the original status is Stopped, it also demands new evidence. Copy yields
' a detached duplicate, so a dialog can edit the copy without touching the caller's instance.
Imports System

Friend NotInheritable Class VelratoWhatsAppConsentEditModel
    Public Property RecipientE164 As String
    Public Property AccountId As Long
    Public Property AccountDisplayName As String
    Public Property OriginalConsentStatus As String
    Public Property ConsentStatus As String
    Public Property Source As String
    Public Property Evidence As String
    Public Property EvidenceAtUtc As Nullable(Of Date)
    Public Property PreviousEvidenceAtUtc As Nullable(Of Date)
    Public Property UpdatedAtUtc As Nullable(Of Date)
    Public Property RowVersion As Byte()
    Public Property IsNew As Boolean

    Public ReadOnly Property IdentityLocked As Boolean
        Get
            Return Not IsNew
        End Get
    End Property

    Public Function HasRequiredValues() As Boolean
        If String.IsNullOrWhiteSpace(RecipientE164) Then Return False
        ' A null status becomes empty and fails the check below; comparisons are ordinal, so
        ' "consented" or "STOPPED" are rejected.
        Dim status As String = If(ConsentStatus, String.Empty).Trim()
        If Not String.Equals(status, "Unknown", StringComparison.Ordinal) AndAlso
           Not String.Equals(status, "Consented", StringComparison.Ordinal) AndAlso
           Not String.Equals(status, "Stopped", StringComparison.Ordinal) Then Return False
        ' Existing records must carry a non-empty RowVersion; new records may have none.
        If Not IsNew AndAlso (RowVersion Is Nothing OrElse RowVersion.Length = 0) Then Return False
        Dim original As String = If(OriginalConsentStatus, String.Empty).Trim()
        ' Any save of a record that was Stopped cannot return to Unknown and needs Source,
        ' Evidence and an evidence time strictly after the previous one: previous 10:00 with new
        ' 10:00 fails, 10:01 passes.
        If String.Equals(original, "Stopped", StringComparison.Ordinal) Then
            If String.Equals(status, "Unknown", StringComparison.Ordinal) Then Return False
            If String.IsNullOrWhiteSpace(Source) OrElse String.IsNullOrWhiteSpace(Evidence) OrElse Not EvidenceAtUtc.HasValue Then Return False
            If PreviousEvidenceAtUtc.HasValue AndAlso EvidenceAtUtc.Value <= PreviousEvidenceAtUtc.Value Then Return False
        End If
        Return True
    End Function

    Public Function Copy() As VelratoWhatsAppConsentEditModel
        ' Copies every property; RowVersion is cloned so changes to the copy's bytes leave the
        ' source array unchanged.
        Return New VelratoWhatsAppConsentEditModel() With {
            .RecipientE164 = RecipientE164,
            .AccountId = AccountId,
            .AccountDisplayName = AccountDisplayName,
            .OriginalConsentStatus = OriginalConsentStatus,
            .ConsentStatus = ConsentStatus,
            .Source = Source,
            .Evidence = Evidence,
            .EvidenceAtUtc = EvidenceAtUtc,
            .PreviousEvidenceAtUtc = PreviousEvidenceAtUtc,
            .UpdatedAtUtc = UpdatedAtUtc,
            .RowVersion = If(RowVersion Is Nothing, Nothing, DirectCast(RowVersion.Clone(), Byte())),
            .IsNew = IsNew
        }
    End Function
End Class
