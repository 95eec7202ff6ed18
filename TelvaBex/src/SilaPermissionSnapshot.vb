Public NotInheritable Class SilaRoleResourceProfile
    Public Property Ready As Boolean
    Public Property Version As Integer
    Public Property ScopeMode As SilaPermissionDataScope = SilaPermissionDataScope.Own
    Public Property HasRow As Boolean
    Public Property Compat As Dictionary(Of String, Boolean)
    Public Property ActionContractVersion As Integer
    Public Property ActionContractRevision As Integer
End Class

Public NotInheritable Class SilaRoleSnapshot
    Public Property GroupNo As Long
    Public Property IsPrimary As Boolean
    Public Property Grants As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property Profiles As New Dictionary(Of String, SilaRoleResourceProfile)(StringComparer.OrdinalIgnoreCase)
    Public Property Books As New HashSet(Of Long)()
    Public Property SavedByScreen As Boolean
    Public Property LegacyShowAllDocuments As Boolean
    Public Property LegacyColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property LegacyAllowedFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Friend Property NativeLegacyCapacity As Func(Of VelratoPermissionDefinition, Boolean, Boolean?)
    Friend Property ReplacementKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Friend Function LiveLegacyCapacity(definition As VelratoPermissionDefinition, defaultAllowed As Boolean) As Boolean
        If definition Is Nothing OrElse definition.LegacyFields Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return defaultAllowed
        Dim fields = definition.LegacyFields.
            Where(Function([field]) LegacyColumns.Contains([field])).ToArray()
        If fields.Length = 0 Then Return defaultAllowed
        Return If(definition.LegacyAllRequired,
                  fields.All(Function([field]) LegacyAllowedFields.Contains([field])),
                  fields.Any(Function([field]) LegacyAllowedFields.Contains([field])))
    End Function

    Public Function ToInput() As SilaRoleResourceInput
        Dim input As New SilaRoleResourceInput With {
            .GroupNo = GroupNo,
            .IsPrimary = IsPrimary,
            .AssignedBooks = New HashSet(Of Long)(Books),
            .LegacyShowAllDocuments = LegacyShowAllDocuments,
            .EnforcedGrantAuthority = SavedByScreen
        }
        For Each grant In Grants
            input.GrantedKeys.Add(grant)
        Next
        input.NativeLegacyCapacity = NativeLegacyCapacity
        input.ReplacementKeys = New HashSet(Of String)(ReplacementKeys, StringComparer.OrdinalIgnoreCase)
        For Each profile In Profiles
            If profile.Value.Ready Then input.ReviewedResources.Add(profile.Key)
            If profile.Value.ActionContractVersion <> 0 Then input.ActionContractVersions(profile.Key) = profile.Value.ActionContractVersion
            input.ScopeByResource(profile.Key) = profile.Value.ScopeMode
            If profile.Value.Compat IsNot Nothing Then
                Dim compat = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
                For Each field In profile.Value.Compat
                    compat(field.Key) = field.Value
                Next
                input.FrozenCompat(profile.Key) = compat
            End If
        Next
        Dim capturedColumns = LegacyColumns
        Dim capturedAllowed = LegacyAllowedFields
        input.LegacyAllowed = Function(fieldName As String) As Boolean?
                                  If String.IsNullOrWhiteSpace(fieldName) OrElse
                                     (capturedColumns.Count > 0 AndAlso Not capturedColumns.Contains(fieldName)) Then Return Nothing
                                  Return capturedAllowed.Contains(fieldName)
                              End Function
        Return input
    End Function
End Class

Friend NotInheritable Class SilaPermissionSnapshot
    Public Property UserNo As Long
    Public Property SchemaReady As Boolean
    Public Property Migrated As Boolean
    Public Property RoleConfigured As Boolean
    Public Property LoadFailed As Boolean
    Public Property StoreUnavailable As Boolean
    Public Property TransientReason As String = String.Empty
    Public Property Roles As New List(Of SilaRoleSnapshot)
    Public Property RoleSavedByScreen As Boolean
    Public Property EnforcementEnabled As Boolean = True
    Public Property RolePermissions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property UserOverrides As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)
    Public Property Scopes As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
    Public Property UserScopes As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
    Public Property LegacyRoleColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property LegacyRoleAllowedFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Friend Property PriorPolicyEvidence As VelratoPriorPolicyEvidence
    Friend Property NativeSourceBinding As String
    Friend Property NativeUserInstance As Guid
End Class
