''' <summary>
''' Mutable settings object for one import run, covering document type, numbering table, defaults,
''' branch, shift, cost center, append targets and feature switches. Unset numbers are 0, strings
''' are empty, ValidationContext is Nothing, and DefaultDate is the day of creation.
''' </summary>
Friend NotInheritable Class VelratoQaidImportSettings
    Public Property DocumentType As Long
    Public Property NumberTableName As String = ""
    Public Property DefaultDate As Date = Date.Today
    Public Property HeaderNote As String = ""
    Public Property ValidationContext As VelratoQaidLineValidationContext
    Public Property ShiftID As Long
    Public Property BranchID As Long
    Public Property IsQaidFirst As Long
    Public Property IsQaidLast As Long
    Public Property DefaultCostCenterID As Long
    Public Property AppendToQaidID As Long
    Public Property AppendDocumentID As Long
    Public Property CanCreateAccounts As Boolean
    Public Property SubLedgerEnabled As Boolean
End Class
