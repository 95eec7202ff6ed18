Partial Public Class RptLabResultReport
    ''' <summary>
    ''' Throws when a loaded layout has dropped a control that the binding fills, so a broken
    ''' layout is refused before it prints or is saved.
    ''' </summary>
    Public Sub ValidateLayout()
        Dim bound As DevExpress.XtraReports.UI.XRControl() = {FacilityLabel, FacilitySubtitle, AddressLabel, Logo, PatientCell,
            RequestCell, AccessionQr, PartialLabel, AuthorLabel}
        Dim missing = bound.Where(Function(c) c Is Nothing OrElse c.RootReport IsNot Me).
            Select(Function(c) If(c Is Nothing, "?", c.Name)).ToList()
        If missing.Count > 0 Then
            Throw New InvalidOperationException("تصميم تقرير المختبر ينقصه: " & String.Join("، ", missing))
        End If
    End Sub
End Class
