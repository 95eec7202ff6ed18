''' <summary>
''' Maps a product name to an activation support route by comparing it with two configured product
''' names, trimmed and case-insensitively, checking silaProductName first so it wins if both
''' configured names are equal, and returning None when neither matches.
''' </summary>
Public NotInheritable Class SilaActivationSupportPolicy

    Private Sub New()
    End Sub

    Public Shared Function Resolve(productName As String,
                                   silaProductName As String,
                                   pelvatixProductName As String) As SilaActivationSupportRoute
        ' A null or whitespace-only name trims to the empty string, so a blank product name
        ' matches a blank silaProductName and gets CentralSupport.
        If String.Equals((If(productName, String.Empty)).Trim(),
                         (If(silaProductName, String.Empty)).Trim(),
                         StringComparison.OrdinalIgnoreCase) Then
            Return SilaActivationSupportRoute.CentralSupport
        End If

        If String.Equals((If(productName, String.Empty)).Trim(),
                         (If(pelvatixProductName, String.Empty)).Trim(),
                         StringComparison.OrdinalIgnoreCase) Then
            Return SilaActivationSupportRoute.RustDesk
        End If

        Return SilaActivationSupportRoute.None
    End Function

End Class
