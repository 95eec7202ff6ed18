''' <summary>
''' Carries one final report request: its type, source text, a date range kept as strings, cost
''' center details and an until-only flag.
''' </summary>
Public Class SilaFinalReportDraft

    Public Property ReportType As String = ""
    Public Property OriginalText As String = ""
    Public Property FromDate As String = ""
    Public Property ToDate As String = ""
    Public Property CostCenterId As Integer = 0
    Public Property CostCenterName As String = ""
    Public Property CostCenterText As String = ""
    Public Property UntilOnly As Boolean = False

End Class
