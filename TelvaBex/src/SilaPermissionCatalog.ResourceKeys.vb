Partial Public NotInheritable Class SilaPermissionCatalog

    ' A component (domain) name in the catalogue's canonical form, trimmed and lower-case as the
    ' resource keys are written: " Sales" gives "sales".
    Public Shared Function CanonicalComponent(component As String) As String
        Return If(component, String.Empty).Trim().ToLowerInvariant()
    End Function

    ' The resource key of a page inside a component: "sales" and "Invoice" give "sales.invoice". A
    ' blank page names the component itself, as a container's resource key is its domain; a blank
    ' component names no resource.
    Public Shared Function ResourceKey(component As String, pageName As String) As String
        Dim root = CanonicalComponent(component)
        Dim page = If(pageName, String.Empty).Trim().ToLowerInvariant()
        If root.Length = 0 OrElse page.Length = 0 Then Return root
        Return root & "." & page
    End Function
End Class
