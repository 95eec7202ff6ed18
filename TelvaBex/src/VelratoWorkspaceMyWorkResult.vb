Imports System.Data

' Carries My Work document rows together with the sender-specific metrics
' and the document type those metrics belong to.
Public NotInheritable Class VelratoWorkspaceMyWorkResult
    ''' <summary>
    ''' Both collections start empty, so a result with no documents or metrics needs no Nothing
    ''' checks.
    ''' </summary>
    Public Property Documents As DataTable = New DataTable()
    Public Property Kpis As List(Of VelratoWorkspaceMetric) = New List(Of VelratoWorkspaceMetric)()
    Public Property KpiDocumentType As Integer
End Class
