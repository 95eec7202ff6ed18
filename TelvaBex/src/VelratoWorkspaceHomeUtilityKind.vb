''' <summary>
''' Utility tiles of the workspace home. VelratoWorkspaceHomeUtilityPolicy pairs caption i with
''' the kind whose value is i, so the values follow its caption order.
''' </summary>
Public Enum VelratoWorkspaceHomeUtilityKind
    Logout = 0
    Appearance = 1
    Settings = 2
    Help = 3
    License = 4
    Backup = 5
    WhatsApp = 6
    Updates = 7
    Guide = 8
End Enum
