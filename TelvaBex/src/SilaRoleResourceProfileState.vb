''' <summary>Where a role's resource profile came from: reviewed on the role screen, the legacy columns, or a failed load.</summary>
Public Enum SilaRoleResourceProfileState
    Reviewed
    Legacy
    LoadFailed
End Enum
