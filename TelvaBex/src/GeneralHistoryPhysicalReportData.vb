''' <summary>
''' Holds a report's sections table plus facility, patient and encounter header text; the strings
''' start empty, while Sections starts as Nothing.
''' </summary>
Public Class GeneralHistoryPhysicalReportData
#Region "Properties"
    Public Property Sections As DataTable

    Public Property Facility As String = ""

    Public Property PatientHeader As String = ""

    Public Property EncounterHeader As String = ""
#End Region

End Class
