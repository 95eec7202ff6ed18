Imports System.Globalization

' Reads a TblSecurityDataScope row as a bookkeeping record: its kind from the reserved resource
' key, and its storage key as seen from one principal.
Partial Public NotInheritable Class SilaPermissionPriorPolicy

    ' "__sila_perm_meta/v1/fk/<instance>/<digest>" gives "FK". An ordinary scope row, another
    ' protocol version or an unknown kind gives "", which matches no kind.
    Public Shared Function Kind(row As DataRow) As String
        Dim key = Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)
        If key Is Nothing OrElse Not key.StartsWith(MetadataPrefix, StringComparison.Ordinal) Then Return String.Empty
        Dim rest = key.Substring(MetadataPrefix.Length)
        Dim slash = rest.IndexOf("/"c)
        Dim name = If(slash < 0, rest, rest.Substring(0, slash)).ToUpperInvariant()
        Return If(Layouts.ContainsKey(name), name, String.Empty)
    End Function

    ' The row's storage key when the row belongs to the given principal; "" for any other
    ' principal, so a row of another group never matches a key of this one.
    Public Shared Function StorageKey(row As DataRow, principalType As Integer, principalID As Long) As String
        If row.IsNull("PrincipalType") OrElse row.IsNull("PrincipalID") OrElse
           Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) <> principalType OrElse
           Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) <> principalID Then Return String.Empty
        Return Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)
    End Function
End Class
