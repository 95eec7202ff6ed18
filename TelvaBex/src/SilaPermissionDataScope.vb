''' <summary>
''' Whose documents a role sees for a resource, stored in TblSecurityDataScope.ScopeMode
''' (CHECK ScopeMode IN(1,2,3)); a wider scope has a larger value.
''' </summary>
Public Enum SilaPermissionDataScope
    Own = 1
    Assigned = 2
    All = 3
End Enum
