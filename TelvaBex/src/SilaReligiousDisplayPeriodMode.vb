''' <summary>Whether the religious card counts toward the current period or the next one.</summary>
Public Enum SilaReligiousDisplayPeriodMode
    CurrentPeriod
    NextPeriod
End Enum
