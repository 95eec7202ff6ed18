''' <summary>Result of saving a journal line; Empty means there was nothing to save.</summary>
Public Enum SilaQaidLineSaveStatus
    Empty
    Saved
    Incomplete
    Failed
End Enum
