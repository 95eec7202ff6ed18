Partial Public NotInheritable Class SilaWhatsAppCenterPresenter
    ''' <summary>
    ''' True when the live row still carries the identity fields the bulk check snapshot copied.
    ''' </summary>
    Public Shared Function IsSameBulkVerificationSnapshot(expected As VelratoWhatsAppImportRow, candidate As VelratoWhatsAppImportRow) As Boolean
        If expected Is Nothing OrElse candidate Is Nothing Then Return False
        Return expected.ImportRowId = candidate.ImportRowId AndAlso
            expected.AccountId = candidate.AccountId AndAlso
            String.Equals(expected.RecipientE164, candidate.RecipientE164, StringComparison.Ordinal) AndAlso
            expected.Selected = candidate.Selected AndAlso
            expected.IsEligible = candidate.IsEligible
    End Function
End Class
