''' <summary>Menu a shortcut candidate is listed under.</summary>
Public Enum VelratoWorkspaceShortcutCandidateCategory
    Books
    Reports
    Screens
    OtherRoutes
End Enum
