''' <summary>
''' Holds one lab test of a request, with its report id, edit flag, specimen and result text;
''' LabRequestEntrySet pairs a DataTable of rows with the list of these entries.
''' </summary>
Public NotInheritable Class LabRequestTestEntry
    Public Property Context As MedicalServiceContext
    Public Property Template As LabTemplateDefinition
    Public Property ReportId As Long
    Public Property Editable As Boolean
    Public Property TestOrder As Integer
    Public Property TestName As String = ""
    Public Property SpecimenID As Long
    Public Property TestDate As Date = Date.Today
    Public Property Method As String = ""
    Public Property NarrativeResult As String = ""
    Public Property CorrectionReason As String = ""
    Public ReadOnly Property DeviceResultIds As New List(Of Long)
    ''' <summary>
    ''' Picks one of three labels: a report with ReportId above zero that is not editable, one above
    ''' zero that is editable, and any entry whose ReportId is zero or less, whatever Editable says.
    ''' </summary>
    Public ReadOnly Property StatusText As String
        Get
            If Not Editable AndAlso ReportId > 0 Then Return "محفوظ"
            If ReportId > 0 Then Return "تصحيح"
            Return "منتظر"
        End Get
    End Property
End Class

Public NotInheritable Class LabRequestEntrySet
    Public Property Rows As DataTable
    Public ReadOnly Property Tests As New List(Of LabRequestTestEntry)
End Class
