' Switches the DevExpress default skin by product. Velrato gets WXI with the Office White palette,
' and any other product gets Default with no palette. Company selection always uses WXI with
' Office White. ApplySkin returns early when the target is already active. IsApplying reports True
' only while SetSkinStyle runs, and Finally clears it even if the call throws.
Imports DevExpress.LookAndFeel

''' <summary>Owns product-shell theme policy.</summary>
Public NotInheritable Class VelratoProductThemePolicy
    Private Shared _applying As Boolean

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property IsApplying As Boolean
        Get
            Return _applying
        End Get
    End Property

    Public Shared Sub ApplyForCurrentProduct()
        Dim velrato = String.Equals(Convert.ToString(TelvaBexModule.SystemTypeName), Convert.ToString(TelvaBexModule.VelratoName), StringComparison.OrdinalIgnoreCase)
        ApplySkin(If(velrato, "WXI", "Default"), If(velrato, "Office White", String.Empty))
    End Sub

    Public Shared Sub ApplyForCompanySelection()
        ApplySkin("WXI", "Office White")
    End Sub

    Private Shared Sub ApplySkin(skin As String, palette As String)
        Dim currentLookAndFeel = UserLookAndFeel.Default
        ' An empty palette means only the skin name has to match.
        If String.Equals(currentLookAndFeel.ActiveSkinName, skin, StringComparison.Ordinal) AndAlso
           (String.IsNullOrEmpty(palette) OrElse String.Equals(currentLookAndFeel.ActiveSvgPaletteName, palette, StringComparison.Ordinal)) Then
            Return
        End If
        _applying = True
        Try
            If Not String.IsNullOrEmpty(palette) Then currentLookAndFeel.SetSkinStyle(skin, palette) Else currentLookAndFeel.SetSkinStyle(skin)
        Finally
            _applying = False
        End Try
    End Sub
End Class
