' Holds one trial balance report draft as plain settable properties, each starting with a default
' value, and no logic of its own.
Option Strict On
Option Explicit On

Public Class VelratoTrialBalanceReportDraft
    Public Property ReportType As String = "detail_summary"
    Public Property OriginalText As String = ""
    ''' <summary>
    ''' Dates are kept as strings, so nothing here checks their format or their order.
    ''' </summary>
    Public Property FromDate As String = ""
    Public Property ToDate As String = ""
    Public Property CostCenterId As Integer = 0
    Public Property CostCenterName As String = ""
    Public Property CostCenterText As String = ""
End Class
