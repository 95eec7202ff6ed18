''' <summary>
''' A user's own override of a permission, stored in TblUserPermissionOverride.Effect
''' (CHECK Effect IN(-1,1)): Deny is -1, Allow is 1; Inherit (0) is no stored row and leaves the group's decision.
''' </summary>
Public Enum SilaPermissionEffect
    Deny = -1
    Inherit = 0
    Allow = 1
End Enum
