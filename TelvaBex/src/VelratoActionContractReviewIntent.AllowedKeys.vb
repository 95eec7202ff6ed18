Partial Public NotInheritable Class VelratoActionContractReviewIntent

    ' The capacity keys the reviewed contract admits: the resource's reviewable definitions that
    ' its semantic version supports, each counted against the key it was seeded from (editdraft
    ' counts as edit).
    Public ReadOnly Property AllowedKeys As ISet(Of String)
        Get
            Return New HashSet(Of String)(SilaPermissionCatalog.ResourceDefinitions(ResourceKey).
                Where(Function(item) item.Actions.HasFlag(VelratoPermissionAction.Review) AndAlso VelratoPermissionActionContract.SupportsDefinition(item, SemanticVersion)).
                Select(Function(item) SilaPermissionCatalog.CapacityBasisKey(item)), StringComparer.OrdinalIgnoreCase)
        End Get
    End Property
End Class
