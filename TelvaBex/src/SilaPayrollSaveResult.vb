''' <summary>Outcome of saving a payroll run draft, with the journal it posted when it posted one.</summary>
Public Class SilaPayrollSaveResult
    Public Property Success As Boolean
    Public Property ErrorMessage As String = ""
    Public Property PayrollRunID As Long
    Public Property QaidID As Long
    Public Property QaidDocumentType As Long
    Public Property QaidDocumentID As Long
End Class
