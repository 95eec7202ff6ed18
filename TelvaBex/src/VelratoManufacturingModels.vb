' Plain data holders for manufacturing batch costing. A batch document carries its outputs, the
' raw-material contributions tied to output lines by OutputLineID, and demand links from source
' documents. A cost result returns the outputs and contributions with material and expense totals,
' and an expense destination records one output line's material cost and allocated expense.
Option Strict On
Option Explicit On

Partial Public NotInheritable Class VelratoManufacturingBatchContribution
    Public Property ContributionID As Long
    Public Property OutputLineID As Long
    Public Property RawLineID As Long
    ''' <summary>
    ''' Nullable, so a contribution need not point at a recipe line.
    ''' </summary>
    Public Property RecipeLineID As Long?
    Public Property RawItemID As Long
    Public Property RawUnitID As Long
    ''' <summary>
    ''' Defaults to 1, so a contribution whose factor is never set keeps its quantities unscaled.
    ''' </summary>
    Public Property RawUnitFactor As Decimal = 1D
    Public Property RawStoreID As Long
    Public Property SlahiaDate As Date?
    Public Property RecipeOutputBaseQuantity As Decimal
    Public Property RecipeRawQuantity As Decimal
    Public Property PlannedBaseQuantity As Decimal
    Public Property ActualBaseQuantity As Decimal
    Public Property ActualCost As Decimal
    Public Property IsManual As Boolean
    Public Property RowVersion As Byte()
End Class

''' <summary>
''' Ties a quantity from a source document and movement to one batch output line.
''' </summary>
Public NotInheritable Class VelratoManufacturingDemandLink
    Public Property DemandLinkID As Long
    Public Property SourceDocumentType As Long
    Public Property SourceFatoraID As Long
    Public Property SourceMovementID As Long
    Public Property OutputLineID As Long
    Public Property Quantity As Decimal
    Public Property IsCommitted As Boolean
End Class

Public NotInheritable Class VelratoManufacturingBatchDocument
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    Public Property DocumentWait As Integer
    Public Property Del As Integer
    Public Property Version As Integer
    Public Property AnchorMovementID As Long?
    ''' <summary>
    ''' New documents default to value-based allocation unless the caller sets another mode.
    ''' </summary>
    Public Property AllocationMode As SilaInvoiceExpenseAllocationMode = SilaInvoiceExpenseAllocationMode.ByValue
    Public Property WorkOrderLoading As Decimal
    Public Property DiscountPercent As Decimal?
    ''' <summary>
    ''' The collections start empty rather than Nothing on a new instance, so callers can add to
    ''' them at once.
    ''' </summary>
    Public Property Outputs As New List(Of SilaManufacturingBatchOutput)
    Public Property Contributions As New List(Of VelratoManufacturingBatchContribution)
    Public Property DemandLinks As New List(Of VelratoManufacturingDemandLink)
    Public Property Snapshot As String
    Public Property UseRelativeValueAllocation As Boolean
    Public Property JointCostAvailable As Boolean
    Public Property IsLegacy As Boolean
    Public Property HasEffectiveHistory As Boolean
    Public Property HasEffectiveNetEffect As Boolean
    Public Property HasNewerRevision As Boolean
End Class

Public NotInheritable Class VelratoManufacturingBatchCostResult
    Public Property Outputs As New List(Of SilaManufacturingBatchOutput)
    Public Property Contributions As New List(Of VelratoManufacturingBatchContribution)
    Public Property MaterialTotal As Decimal
    Public Property ExpenseTotal As Decimal
    Public Property UndistributedExpenses As Decimal
    ''' <summary>
    ''' Computed on each read and never stored. UndistributedExpenses is left out, so material 100
    ''' and expense 20 give 120 even when 5 is undistributed.
    ''' </summary>
    Public ReadOnly Property Total As Decimal
        Get
            Return MaterialTotal + ExpenseTotal
        End Get
    End Property
End Class

''' <summary>
''' One output line's share of batch expenses, keyed by its store, tree and cost centre.
''' </summary>
Public NotInheritable Class VelratoManufacturingBatchExpenseDestination
    Public Property OutputLineID As Long
    Public Property StoreID As Long
    Public Property TreeID As Long
    Public Property CostCenterID As Long
    Public Property MaterialCost As Decimal
    Public Property ExpenseAllocated As Decimal
End Class
