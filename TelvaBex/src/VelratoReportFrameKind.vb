''' <summary>Whether a report frame shows a report or a single document.</summary>
Public Enum VelratoReportFrameKind
    Report
    Document
End Enum
