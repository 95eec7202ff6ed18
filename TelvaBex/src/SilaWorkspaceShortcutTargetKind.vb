''' <summary>
''' What a workspace shortcut opens; stored in TblWorkspaceShortcut.TargetKind, where the kinds that
''' carry a command name (ribbon command and report) are 2 and 4. A module's own commands are routed
''' as DocumentFlow, which is a ribbon command: routes and shortcuts read that kind only.
''' </summary>
Public Enum SilaWorkspaceShortcutTargetKind
    ModuleApplication = 1
    RibbonCommand = 2
    DocumentBook = 3
    Report = 4
    DocumentFlow = 2
End Enum
