''' <summary>
''' Result of an inventory count line calculation.
''' </summary>
Public NotInheritable Class VelratoInventoryCountResult

    Public Property BookQuantity As Decimal
    Public Property PhysicalQuantity As Decimal
    Public Property UnitFactor As Decimal
    Public Property PhysicalBaseQuantity As Decimal
    Public Property DifferenceBaseQuantity As Decimal
    Public Property AdjustmentUnitQuantity As Decimal
    ''' <summary>
    ''' ShortageQuantity and SurplusQuantity are the only inputs to NeedsAdjustment.
    ''' </summary>
    Public Property ShortageQuantity As Decimal
    Public Property SurplusQuantity As Decimal
    Public Property BaseItemCost As Decimal
    Public Property SelectedUnitCost As Decimal ' Cost per selected adjustment unit
    Public Property AdjustmentValue As Decimal
    Public Property StatusName As String

    ''' <summary>
    ''' The result is true only when at least one of these two is strictly positive, so zero or
    ''' negative values in both mean no adjustment.
    ''' </summary>
    Public ReadOnly Property NeedsAdjustment As Boolean
        Get
            Return ShortageQuantity > 0 OrElse SurplusQuantity > 0
        End Get
    End Property

End Class
