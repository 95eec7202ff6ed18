''' <summary>
''' What a workspace shortcut opens; stored in TblWorkspaceShortcut.TargetKind, where the kinds that
''' carry a command name (ribbon command and report) are 2 and 4.
''' </summary>
Public Enum SilaWorkspaceShortcutTargetKind
    ModuleApplication = 1
    RibbonCommand = 2
    DocumentBook = 3
    Report = 4
    DocumentFlow = 5
End Enum
