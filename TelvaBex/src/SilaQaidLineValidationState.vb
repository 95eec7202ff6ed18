''' <summary>Result of checking a journal line before saving it.</summary>
Public Enum SilaQaidLineValidationState
    Empty
    Incomplete
    Valid
End Enum
