''' <summary>
''' Describes one report metric: key, caption, aggregate kind (None by default) and weight key.
''' </summary>
Public NotInheritable Class SilaReportMetric
    Public Property Key As String
    Public Property Caption As String
    Public Property Aggregate As SilaReportAggregate = SilaReportAggregate.None
    Public Property WeightKey As String
End Class
