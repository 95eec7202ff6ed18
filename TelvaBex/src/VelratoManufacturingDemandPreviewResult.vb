''' <summary>
''' What VelratoManufacturingDemandService.Preview found for a selection: the products to make, the
''' sale lines behind them, the returns to settle, what was skipped and why, and a snapshot of the
''' source rows that CreateDraft compares before it writes.
''' </summary>
Partial Public NotInheritable Class VelratoManufacturingDemandPreviewResult
    Public Property Selection As VelratoManufacturingDemandSelection
    Public Property Mode As SilaManufacturingDemandMode
    Public Property CutoffDate As Date
    Public Property ProductionDate As Date
    Public Property PermissionIdentity As String
    Public Property DatabaseIdentity As String
    Public Property SourceSnapshot As String
    Public Property RawStoreID As Long
    Public Property AllocationMode As SilaInvoiceExpenseAllocationMode
    Public Property Rows As New List(Of SilaManufacturingDemandRow)
    Public Property Sources As New List(Of SilaManufacturingDemandSource)
    Public Property Returns As New List(Of SilaManufacturingDemandReturn)
    Public Property Warnings As New List(Of String)
    ''' <summary>Selected movements the query did not return (not approved).</summary>
    Public Property SkippedNotPosted As Integer
    Public Property SkippedNotSale As Integer
    ''' <summary>Selected sale lines already covered by earlier production.</summary>
    Public Property SkippedCovered As Integer

    ''' <summary>Nothing is left to produce: no product row came out of the selection.</summary>
    Public ReadOnly Property NothingToProduce As Boolean
        Get
            Return Rows.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' A draft can be made when some products are chosen, each has a recipe and a quantity within
    ''' what is available, and every return is settled against its sale lines.
    ''' </summary>
    Public ReadOnly Property CanCreate As Boolean
        Get
            Dim chosen = Rows.Where(Function(row) row.Include).ToList()
            Return chosen.Count > 0 AndAlso
                   chosen.All(Function(row) row.HasRecipe AndAlso row.RequestedBaseQuantity > 0D AndAlso row.RequestedBaseQuantity <= row.AvailableBaseQuantity) AndAlso
                   Not Returns.Any(Function(item) item.Unresolved <> 0D)
        End Get
    End Property

    ''' <summary>One line naming what was skipped; empty when nothing was.</summary>
    Public ReadOnly Property SkippedSummary As String
        Get
            Dim parts As New List(Of String)
            If SkippedNotPosted > 0 Then parts.Add(SkippedNotPosted.ToString(Globalization.CultureInfo.InvariantCulture) & " غير معتمدة")
            If SkippedNotSale > 0 Then parts.Add(SkippedNotSale.ToString(Globalization.CultureInfo.InvariantCulture) & " ليست مبيعات")
            If SkippedCovered > 0 Then parts.Add(SkippedCovered.ToString(Globalization.CultureInfo.InvariantCulture) & " مصنّعة سابقًا")
            Return If(parts.Count = 0, String.Empty, "تم تخطي حركات: " & String.Join("، ", parts) & ".")
        End Get
    End Property
End Class
