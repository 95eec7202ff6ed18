''' <summary>
''' Carries one load of the inventory workspace in three parts: headline figures (item, stocked, low
''' and out-of-stock counts, stock value with its availability, store count), a trend table with its
''' chart binding and title, and a low-stock table with its grid columns. Each part has its own
''' error message, empty by default; every collection starts empty rather than Nothing, and counts
''' start at zero.
''' </summary>
Public NotInheritable Class VelratoInventoryWorkspaceSnapshot
    Public Property Metrics As List(Of VelratoWorkspaceMetric) = New List(Of VelratoWorkspaceMetric)()
    Public Property MetricsErrorMessage As String = String.Empty
    Public Property ItemCount As Decimal
    Public Property StockedItemCount As Decimal
    Public Property InventoryValue As Decimal
    Public Property InventoryValueAvailability As VelratoWorkspaceMetricAvailability =
        VelratoWorkspaceMetricAvailability.Available
    Public Property LowStockCount As Decimal
    Public Property OutOfStockCount As Decimal
    Public Property StoreCount As Decimal

    Public Property Trend As DataTable = New DataTable()
    Public Property TrendErrorMessage As String = String.Empty
    Public Property TrendBinding As VelratoWorkspaceChartBindingDefinition =
        New VelratoWorkspaceChartBindingDefinition()
    Public Property TrendTitle As String = String.Empty

    Public Property LowStockItems As DataTable = New DataTable()
    Public Property LowStockErrorMessage As String = String.Empty
    Public Property LowStockColumns As List(Of SilaWorkspaceGridColumnDefinition) =
        New List(Of SilaWorkspaceGridColumnDefinition)()
End Class
