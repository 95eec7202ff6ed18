Partial Public NotInheritable Class SilaPermissionV2SchemaService

    ' A resource lives in the version-2 store when it is an ordinary resource that the catalogue
    ' keeps as a resource profile: its TblSecurityDataScope row carries the ProfileVersion the
    ' editors compare. Key-only entries (containers, access bridges) live only as
    ' TblSecurityPermission keys, and metadata keys are bookkeeping, not resources.
    Friend Shared Function UsesV2Storage(resourceKey As String) As Boolean
        If String.IsNullOrWhiteSpace(resourceKey) OrElse SilaPermissionPriorPolicy.IsMetadataKey(resourceKey) Then Return False
        Return SilaPermissionCatalog.ResourceDefinitions(resourceKey).Any(Function(item) Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(item))
    End Function
End Class
