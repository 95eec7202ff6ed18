''' <summary>
''' Plain result holders with no logic: one carries a draft's outcome, tables and import details,
''' the other a post's outcome and resulting IDs; string fields start empty, not Nothing.
''' </summary>
Public Class SilaPayrollDraftResult
    Public Property Success As Boolean
    Public Property ErrorMessage As String = ""
    ''' <summary>
    ''' Lines and Components have no initializer, so they stay Nothing until assigned.
    ''' </summary>
    Public Property Lines As DataTable
    Public Property Components As DataTable
    Public Property UsedBioTime As Boolean
    Public Property SourceMode As String = "Sila"
    Public Property ImportSummary As String = ""
    Public Property CanBuildFromSilaOnly As Boolean
    Public Property FailureReasonCode As String = ""
End Class

Public Class SilaPayrollPostResult
    Public Property Success As Boolean
    Public Property ErrorMessage As String = ""
    Public Property PayrollRunID As Long
    Public Property QaidID As Long
    Public Property QaidDocumentType As Long
    Public Property QaidDocumentID As Long
End Class
