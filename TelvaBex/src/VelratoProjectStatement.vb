''' <summary>
''' Holds one project's header details and its period totals, and derives profit figures from those
''' totals each time they are read. The raw amounts are plain settable properties. NetRevenue,
''' NetCostOfSales and NetMaterials each net one pair of amounts, TotalCost and GrossProfit build on
''' those, and NetProfit and ProfitMargin build on them in turn, so changing any amount changes
''' every figure that depends on it. TimeProgress measures schedule progress against a day the
''' caller passes in rather than the current clock.
''' </summary>
Public NotInheritable Class VelratoProjectStatement

    Public Property ProjectID As Long
    Public Property ProjectNo As String = ""
    Public Property ProjectName As String = ""
    Public Property CustomerName As String = ""
    Public Property StateName As String = ""
    Public Property TypeName As String = ""
    Public Property CostCenterName As String = ""
    Public Property DateStart As Date?
    Public Property DateFinish As Date?
    Public Property ContractValue As Decimal
    Public Property EstimatedCost As Decimal
    Public Property PeriodFrom As Date?
    Public Property PeriodTo As Date?

    Public Property Sales As Decimal
    Public Property SalesReturns As Decimal
    Public Property CostOfSales As Decimal
    Public Property CostOfReturns As Decimal
    Public Property MaterialsIssued As Decimal
    Public Property MaterialsReturned As Decimal
    Public Property Expenses As Decimal
    Public Property Receipts As Decimal
    Public Property Payments As Decimal
    Public Property Purchases As Decimal
    Public Property PurchaseReturns As Decimal
    Public Property DocumentCount As Integer

    Public ReadOnly Property NetRevenue As Decimal
        Get
            Return Sales - SalesReturns
        End Get
    End Property

    Public ReadOnly Property NetCostOfSales As Decimal
        Get
            Return CostOfSales - CostOfReturns
        End Get
    End Property

    Public ReadOnly Property NetMaterials As Decimal
        Get
            Return MaterialsIssued - MaterialsReturned
        End Get
    End Property

    Public ReadOnly Property TotalCost As Decimal
        Get
            Return NetCostOfSales + NetMaterials + Expenses
        End Get
    End Property

    ''' <summary>
    ''' Unlike NetProfit, this leaves Expenses out, so GrossProfit minus Expenses equals NetProfit.
    ''' </summary>
    Public ReadOnly Property GrossProfit As Decimal
        Get
            Return NetRevenue - NetCostOfSales - NetMaterials
        End Get
    End Property

    Public ReadOnly Property NetProfit As Decimal
        Get
            Return NetRevenue - TotalCost
        End Get
    End Property

    Public ReadOnly Property ProfitMargin As Decimal?
        Get
            ' Returns Nothing rather than dividing by zero; otherwise, for example, NetProfit 125
            ' on NetRevenue 1000 gives 12.5, with midpoints such as 12.25 rounding to 12.3.
            If NetRevenue = 0 Then Return Nothing
            Return Math.Round((NetProfit / NetRevenue) * 100, 1, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public Function TimeProgress(today As Date) As Decimal?
        If Not DateStart.HasValue OrElse Not DateFinish.HasValue Then Return Nothing
        ' A zero or negative span returns Nothing, which also keeps the division below from using
        ' a zero total.
        If DateFinish.Value.Date <= DateStart.Value.Date Then Return Nothing
        Dim total As Double = (DateFinish.Value.Date - DateStart.Value.Date).TotalDays
        Dim elapsed As Double = (today.Date - DateStart.Value.Date).TotalDays
        Dim pct As Double = elapsed / total * 100.0
        ' Clamping keeps days before the start at 0 and days after the finish at 100; for example,
        ' 3 of 10 days elapsed gives 30.0.
        Return Math.Round(CDec(Math.Max(0, Math.Min(100, pct))), 1, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Starts as Nothing, while Items starts as an empty list.
    ''' </summary>
    Public Property Accounts As DataTable

    Public Property Items As New List(Of VelratoProjectItemVariance)

End Class
