''' <summary>Kind of a financial statement period, stored as PeriodKind; 1 is the annual period.</summary>
Public Enum SilaFinancialStatementPeriodKind
    Annual = 1
End Enum
