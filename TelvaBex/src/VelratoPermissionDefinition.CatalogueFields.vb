' Members read from a definition's own catalogue fields.
Partial Public NotInheritable Class VelratoPermissionDefinition

    ' The department a definition belongs to is its catalogue domain (sales, inventory, ...).
    Public ReadOnly Property DepartmentKey As String
        Get
            Return DomainKey
        End Get
    End Property

    ' Data-scope rows are kept per resource and scope tag, so the tag is the definition's scope
    ' signature.
    Public ReadOnly Property ScopeSignature As String
        Get
            Return ScopeTag
        End Get
    End Property

    ' Reading the resource is itself gated: the resource lives in a version-2 profile and the
    ' catalogue gives it a View action (the same test that decides ShowAllDocument and the
    ' migrated scope rows). Key-only entries (containers, access bridges) are never read-gated.
    Public ReadOnly Property RequiresReadPermission As Boolean
        Get
            Return Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(Me) AndAlso
                   SilaPermissionV2SchemaService.UsesV2Storage(ResourceKey) AndAlso
                   SilaPermissionCatalog.ResourceDefinitions(ResourceKey).Any(Function(item) String.Equals(item.ActionName, "View", StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

    ' Every definition kept in a resource profile (not key-only, with a resource) is frozen and
    ' reviewed with that resource; key-only entries are edited by key alone.
    Public ReadOnly Property Actions As VelratoPermissionAction
        Get
            If SilaPermissionCatalog.IsKeyOnlyRoleDefinition(Me) OrElse String.IsNullOrWhiteSpace(ResourceKey) Then Return VelratoPermissionAction.None
            Return VelratoPermissionAction.Review
        End Get
    End Property
End Class
