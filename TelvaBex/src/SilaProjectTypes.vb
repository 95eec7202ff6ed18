''' <summary>
''' Two property-only classes with no behavior: one carries a project's fields, the other an ID, a
''' number and two flags; any checks on these values belong to the code that fills or reads them.
''' </summary>
Public NotInheritable Class SilaProjectRecord
    Public Property ProjectID As Long
    Public Property ProjectNo As String = ""
    Public Property ProjectName As String = ""
    Public Property ProjectType As Integer
    ''' <summary>
    ''' A new record starts with state 1, not the Integer default of 0.
    ''' </summary>
    Public Property ProjectState As Integer = 1
    Public Property CustomerTreeID As Long
    Public Property DefaultTreeCostID As Long
    ''' <summary>
    ''' Nullable, so a record can hold no date at all.
    ''' </summary>
    Public Property DateStart As Date?
    Public Property DateFinish As Date?
    Public Property ContractValue As Decimal?
    Public Property EstimatedCost As Decimal?
    Public Property ProjectDetails As String = ""
    Public Property HideProject As Boolean
    Public Property BranchID As Long?
    Public Property BudgetAlertMode As Integer?
    Public Property SaveBudgetAlertMode As Boolean
End Class

Public NotInheritable Class SilaProjectSaveResult
    Public Property ProjectID As Long
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, like the record's string properties.
    ''' </summary>
    Public Property ProjectNo As String = ""
    Public Property EnabledProjects As Boolean
    Public Property LicenceBlockedEnable As Boolean
End Class
