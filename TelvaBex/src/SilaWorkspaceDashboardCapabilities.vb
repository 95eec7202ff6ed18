''' <summary>
''' Flags that tell a dashboard which features apply: date range, search, paging and drilldown
''' default to on, while the sheet, store and currency filters default to off.
''' </summary>
Public NotInheritable Class SilaWorkspaceDashboardCapabilities
    Public Property SupportsDateRange As Boolean = True
    Public Property SupportsSheetFilter As Boolean
    Public Property SupportsStoreFilter As Boolean
    Public Property SupportsCurrencyFilter As Boolean
    Public Property SupportsSearch As Boolean = True
    Public Property SupportsPaging As Boolean = True
    Public Property SupportsDrilldown As Boolean = True
End Class
