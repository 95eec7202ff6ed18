''' <summary>
''' Carries one lab result report for a medical service, together with the details needed to show or
''' print it. It holds identification and revision data, approval counts, patient details, request
''' and template details, and the per-field values in Values.
''' </summary>
Public NotInheritable Class LabResultRecord
    Public Sub New()
        ' Every string property is set to an empty string here, so code reading a new record can
        ' compare or concatenate them without checking for Nothing.
        CorrectionReason = ""
        ReportStatus = ""
        AccessionText = ""
        SampleCode = ""
        ApprovedByName = ""
        Method = ""
        EnteredByName = ""
        NarrativeResult = ""
        SickName = ""
        Sex = ""
        ItemName = ""
        ReportGroupName = ""
        ReportGroupNote = ""
        TemplatePrintNote = ""
        RequestSourceName = ""
        DoctorName = ""
        EiadaName = ""
        ' Integer.MaxValue is the largest Integer. In an ascending sort on RequestLineIndex or
        ' ServiceOrder, a record whose position was never assigned therefore lands after every
        ' record that has a real position.
        RequestLineIndex = Integer.MaxValue
        ServiceOrder = Integer.MaxValue
    End Sub

    Public Property IDNumber As Long
    Public Property MedicalServiceID As Guid
    Public Property SpecimenID As Long
    Public Property TemplateID As Long
    Public Property RevisionNo As Integer
    Public Property CorrectedFromID As Long?
    Public Property CorrectionReason As String
    Public Property ReportStatus As String
    Public Property AccessionText As String
    Public Property SampleCode As String
    Public Property IsApproved As Boolean
    Public Property IsFullyApproved As Boolean
    Public Property LineCount As Integer
    Public Property ApprovedLineCount As Integer
    Public Property NotesApproved As Boolean
    Public Property ApprovedByName As String
    Public Property ApprovedAt As Date?
    Public Property ApprovalFromUpgrade As Boolean
    Public Property TestDate As Date
    Public Property Method As String
    Public Property EnteredBy As Long
    Public Property EnteredByName As String
    Public Property PublishedAt As Date?
    Public Property NarrativeResult As String
    Public Property SickNo As Long
    Public Property SickName As String
    Public Property BirthDate As Date?
    Public Property Sex As String
    Public Property ItemName As String
    Public Property ReportGroupName As String
    Public Property ReportGroupOrder As Integer
    Public Property ReportGroupNote As String
    Public Property TemplatePrintNote As String
    Public Property RequestedAt As Date?
    Public Property RequestSourceName As String
    Public Property DoctorName As String
    Public Property EiadaName As String
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property RequestLineIndex As Integer
    Public Property ServiceOrder As Integer

    ''' <summary>
    ''' The list is created with the record and starts empty. The property has no setter, so callers
    ''' fill this same list rather than replacing it.
    ''' </summary>
    Public ReadOnly Property Values As New List(Of LabResultValueRecord)()
End Class
