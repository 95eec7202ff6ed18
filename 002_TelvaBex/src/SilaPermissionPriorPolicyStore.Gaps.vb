Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore
    ' The metadata rows of the seeded table, parsed and keyed as IndexPrefix & storage key (the
    ' form RequireRecord looks up). Ordinary scope rows are passed over; a row Parse refuses
    ' throws, and so does a repeated key.
    Private Shared Function IndexMetadata(scopes As DataTable) As Dictionary(Of String, SilaPermissionPriorMetadata)
        Dim index As New Dictionary(Of String, SilaPermissionPriorMetadata)(StringComparer.Ordinal)
        If Not HasColumns(scopes, "PrincipalType", "PrincipalID", "ResourceKey", "ProfileVersion", "LegacyCompat") Then Return index
        For Each row As DataRow In scopes.Rows
            Dim resourceKey = Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)
            If Not SilaPermissionPriorPolicy.IsMetadataKey(resourceKey) Then Continue For
            Dim principalType = Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture)
            Dim principalID = Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture)
            index.Add(IndexPrefix(principalType, principalID) & resourceKey,
                      SilaPermissionPriorPolicy.Parse(resourceKey, Convert.ToString(row("LegacyCompat"), CultureInfo.InvariantCulture),
                                                      principalType, principalID, Convert.ToInt32(row("ProfileVersion"), CultureInfo.InvariantCulture)))
        Next
        Return index
    End Function

    ' A decision record is a role's FK record (the kind that carries key, origin and cmd) bound
    ' to the given role instance.
    Private Shared Function IsDecisionRecord(record As SilaPermissionPriorMetadata, roleInstance As String) As Boolean
        Return record.Kind = "FK" AndAlso record.PrincipalType = 1 AndAlso record.Fields("r") = roleInstance
    End Function

    ' A row's number or text by column name: an empty cell reads as 0 or "", a missing column
    ' throws, so no check is made on a value that was not read.
    Private Shared Function ReadLong(row As DataRow, column As String) As Long
        Return If(row.IsNull(column), 0L, Convert.ToInt64(row(column), CultureInfo.InvariantCulture))
    End Function

    Private Shared Function ReadText(row As DataRow, column As String) As String
        Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column), CultureInfo.InvariantCulture))
    End Function
End Class
