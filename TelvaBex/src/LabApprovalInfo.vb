''' <summary>
''' Holds the approval status of one medical service's lab report and derives a partial flag and a
''' three-value State string from ReportID, Approved, HasPending and ApprovedLineCount.
''' </summary>
Public NotInheritable Class LabApprovalInfo
    Public Const NotStarted As String = "NotStarted"
    Public Const InProgress As String = "InProgress"
    Public Const ApprovedState As String = "Approved"

    Public Sub New()
        ApprovedByName = ""
        RevokeReason = ""
        RevokedByName = ""
    End Sub

    Public Property MedicalServiceID As Guid
    Public Property ReportID As Long
    Public Property Approved As Boolean
    Public Property ApprovalID As Long
    Public Property ApprovedByName As String
    Public Property ApprovedAt As Date?
    Public Property FromUpgrade As Boolean
    Public Property HasPending As Boolean
    Public Property LineCount As Integer
    Public Property ApprovedLineCount As Integer
    Public Property RevokeReason As String
    Public Property RevokedByName As String
    Public Property RevokedAt As Date?

    Public ReadOnly Property IsPartial As Boolean
        Get
            ' Partial means a saved report that is not approved but already has approved lines:
            ' ReportID 5, Approved False and ApprovedLineCount 2 gives True.
            Return ReportID > 0 AndAlso Not Approved AndAlso ApprovedLineCount > 0
        End Get
    End Property

    Public ReadOnly Property State As String
        Get
            ' Approved alone is not enough. With Approved True but ReportID 0 and HasPending
            ' False, neither check matches and the result is NotStarted.
            If Approved AndAlso ReportID > 0 Then Return ApprovedState
            If ReportID > 0 OrElse HasPending Then Return InProgress
            Return NotStarted
        End Get
    End Property
End Class
