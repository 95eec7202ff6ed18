''' <summary>Warnings carried by an offline session; tested with And.</summary>
<Flags>
Public Enum SilaOfflineSessionWarnings
    None = 0
    ClockWentBack = 1
End Enum
