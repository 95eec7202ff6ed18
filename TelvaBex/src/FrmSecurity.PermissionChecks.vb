Partial Public Class FrmSecurity
    ' A V2 action's cell on a tree row, read as the other V2 readers read it.
    Private Function PermissionV2Value(row As DataRow, actionName As String) As Boolean
        Return PermissionValueToBool(row(actionName))
    End Function

    ' A template may grant a key only when the V2 tree holds it; without a tree snapshot the key's
    ' catalog definition must be in an allowed scope and licensed, as for the tree's own rows.
    Private Function PermissionScopeAvailable(key As String, managedKeys As HashSet(Of String)) As Boolean
        If managedKeys IsNot Nothing Then Return managedKeys.Contains(key)
        Dim definition = SilaPermissionCatalog.Find(key)
        Return definition IsNot Nothing AndAlso PermissionScopeAllowed(definition.ScopeTag) AndAlso
            VelratoModuleAccessService.PermissionAvailable(definition.LicensePermissionName)
    End Function

    Private Shared Function PermissionBelongsToModule(item As VelratoPermissionDefinition, moduleDefinition As VelratoPermissionModulePresentation) As Boolean
        Return String.Equals(item.ModuleKey, moduleDefinition.Key, StringComparison.OrdinalIgnoreCase)
    End Function

    ' A module's base is its container (action Module), the definition that carries the module's own key.
    Private Shared Function PermissionIsModuleBase(item As VelratoPermissionDefinition, moduleDefinition As VelratoPermissionModulePresentation) As Boolean
        Return item.IsContainer AndAlso String.Equals(item.ActionName, "Module", StringComparison.OrdinalIgnoreCase) AndAlso
            PermissionBelongsToModule(item, moduleDefinition)
    End Function
End Class
