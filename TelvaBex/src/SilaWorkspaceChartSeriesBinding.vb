' Pairs a DevExpress chart Series with its argument and value member names, display name and
' enabled flag.
Imports DevExpress.XtraCharts

Public NotInheritable Class SilaWorkspaceChartSeriesBinding
    Public Property Series As Series
    Public Property ArgumentMember As String = String.Empty
    Public Property ValueMember As String = String.Empty
    Public Property DisplayName As String = String.Empty
    Public Property Enabled As Boolean = True
End Class
