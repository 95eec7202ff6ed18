''' <summary>
''' Allows private features only when both product names are non-blank and match ignoring case and
''' the license is allowed. Subscription then always qualifies, Perpetual qualifies only with
''' confirmed services, and every other kind is refused.
''' </summary>
Friend NotInheritable Class VelratoPrivateFeaturePolicy
    Private Sub New()
    End Sub

    Friend Shared Function Allows(product As String, velratoProduct As String,
                                  licenseAllowed As Boolean,
                                  licenseKind As String,
                                  confirmedServices As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(product) OrElse String.IsNullOrWhiteSpace(velratoProduct) OrElse
           Not String.Equals(product, velratoProduct, StringComparison.OrdinalIgnoreCase) OrElse
           Not licenseAllowed Then Return False
        If String.Equals(licenseKind, "Subscription", StringComparison.OrdinalIgnoreCase) Then Return True
        Return String.Equals(licenseKind, "Perpetual", StringComparison.OrdinalIgnoreCase) AndAlso confirmedServices
    End Function
End Class
