''' <summary>How a report metric is summed up; None leaves it out of the totals.</summary>
Public Enum SilaReportAggregate
    None
    Sum
    Count
    Distinct
    Min
    Max
    WeightedAverage
End Enum
