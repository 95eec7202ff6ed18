''' <summary>Outcome of a report provider call.</summary>
Public Enum SilaReportProviderState
    Ok
    Denied
    Invalid
    Unavailable
End Enum
