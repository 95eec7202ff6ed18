''' <summary>How an idle auto-load stage ended: its data was shown, or it was held back.</summary>
Public Enum SilaWorkspaceIdleAutoLoadStageResult
    Committed
    Suppressed
End Enum
