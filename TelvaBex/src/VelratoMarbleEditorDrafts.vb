Option Strict On
Option Explicit On

''' <summary>Dialog-agnostic drafts for a marble plate group inside a quotation.
''' The UI returns one of these; the service persists it.</summary>
Public NotInheritable Class VelratoMarbleGroupDraft
    ''' <summary>
    ''' A new draft gets a fresh GroupID, and the save result reports back under the same
    ''' GroupID.
    ''' </summary>
    Public Property GroupID As Guid = Guid.NewGuid()
    Public Property FatoraID As Long
    Public Property SheetID As Long

    ''' <summary>Existing fatora_details row when the group keeps a stone row.</summary>
    Public Property MaterialLineID As Long?
    ''' <summary>Existing fatora_details row for a direct-sale piece, if any.</summary>
    Public Property DirectServiceLineID As Long?

    Public Property LengthCm As Decimal = 0D
    Public Property WidthCm As Decimal = 0D
    Public Property ThicknessCm As Decimal = 0D
    ''' <summary>
    ''' A new group starts at one piece with all sizes at zero, so a size or count left unset
    ''' still reads as a number.
    ''' </summary>
    Public Property PieceCount As Decimal = 1D

    Public Property ParcelReference As String = ""
    Public Property SourceBarcodeID As Long
    Public Property ExpectedVersion As Long?

    ''' <summary>
    ''' This starts as an empty list so operations can be added without a Nothing check, but the
    ''' setter can still replace it with Nothing.
    ''' </summary>
    Public Property Operations As New List(Of VelratoMarbleOperationDraft)()
    ''' <summary>
    ''' This has no default, so a group starts with no cutting wage attached.
    ''' </summary>
    Public Property CutWage As VelratoMarbleCutWageDraft

    ''' <summary>When True the group already owns invoice quantity and keeps it.</summary>
    Public Property KeepsLineQuantity As Boolean

    ''' <summary>
    ''' Unlike ParcelReference, this starts as Nothing, so readers must handle Nothing.
    ''' </summary>
    Public Property SketchMarkup As String
End Class

''' <summary>Rows displayed in the invoice grid that can open the full group editor.</summary>
Public NotInheritable Class VelratoMarbleEditorLine
    Public Property Draft As VelratoMarbleGroupDraft
    Public Property LineID As Long
    Public Property RowNumber As Integer
    Public Property SourceLabel As String = ""
    Public Property ItemName As String = ""
End Class

''' <summary>Cutting is a wage, not a sale. It rides on the plate group.</summary>
Public NotInheritable Class VelratoMarbleCutWageDraft
    ''' <summary>
    ''' This is nullable here, while the offered option always carries an ItemNisbaID.
    ''' </summary>
    Public Property ItemNisbaID As Long?
    Public Property TechnicianTreeID As Long
    Public Property TechnicianName As String = ""
    Public Property WageKind As SilaMarbleRateKind = SilaMarbleRateKind.Value
    Public Property WageRate As Decimal
    ''' <summary>
    ''' The cutting wage defaults to square meters, while operations default to linear meters.
    ''' </summary>
    Public Property WageUnit As SilaMarbleUnit = SilaMarbleUnit.SquareMeter
    Public Property Edges As SilaMarbleEdges = SilaMarbleEdges.None
    Public Property ManualQuantity As Decimal?
    Public Property IsManualCut As Boolean
End Class

''' <summary>Snapshot of a cutting wage offered to the user.</summary>
Public NotInheritable Class VelratoMarbleCutWageOption
    Public Property ItemNisbaID As Long
    Public Property TechnicianTreeID As Long
    Public Property TechnicianName As String = ""
    Public Property WageKind As SilaMarbleRateKind = SilaMarbleRateKind.Value
    Public Property WageRate As Decimal
    Public Property WageUnit As SilaMarbleUnit = SilaMarbleUnit.SquareMeter
    Public Property DefaultEdges As SilaMarbleEdges = SilaMarbleEdges.None
End Class

''' <summary>One priced service operation in a marble group.</summary>
Public NotInheritable Class VelratoMarbleOperationDraft
    ''' <summary>
    ''' This Guid is the key in VelratoMarbleSaveResult.OperationLineIDs, so it must not change
    ''' between building the draft and reading the result.
    ''' </summary>
    Public Property OperationID As Guid = Guid.NewGuid()
    Public Property InvoiceLineID As Long
    Public Property ServiceItemID As Long
    Public Property ServiceName As String = ""
    Public Property SalesUnit As SilaMarbleUnit = SilaMarbleUnit.LinearMeter
    Public Property Edges As SilaMarbleEdges = SilaMarbleEdges.None
    Public Property ManualSalesQuantity As Decimal?
    Public Property SellingPrice As Decimal
    Public Property TechnicianTreeID As Long
    Public Property TechnicianName As String = ""
    ''' <summary>
    ''' The sales unit and wage unit are separate, so an operation can be sold in one unit and
    ''' paid in another.
    ''' </summary>
    Public Property WageUnit As SilaMarbleUnit = SilaMarbleUnit.LinearMeter
    Public Property WageKind As SilaMarbleRateKind = SilaMarbleRateKind.Value
    Public Property WageRate As Decimal
    ''' <summary>
    ''' This is kept apart from ManualSalesQuantity, so the sold quantity and the paid quantity
    ''' can differ.
    ''' </summary>
    Public Property ManualWageQuantity As Decimal?
    Public Property Category As String = ""
    Public Property ReplacesInvoiceLineID As Long
    ''' <summary>Per-line freehand drawing for this operation.</summary>
    Public Property SketchMarkup As String
End Class

''' <summary>One service the catalog offers for sale at a set per-unit selling price.</summary>
Public NotInheritable Class VelratoMarbleServiceDefinition
    Public Property ServiceItemID As Long
    Public Property ServiceName As String = ""
    Public Property SalesUnit As SilaMarbleUnit = SilaMarbleUnit.LinearMeter
    Public Property SellingPrice As Decimal
    Public Property Enabled As Boolean = True
    ''' <summary>Catalog grouping label ("نوع الخدمة").</summary>
    Public Property Category As String
    ''' <summary>When the service was added to the catalog.</summary>
    Public Property AddedAt As Date?
    ''' <summary>Category for display.</summary>
    Public ReadOnly Property EffectiveCategory As String
        Get
            ' This is recomputed on every read, so edits to Category or ServiceName show at
            ' once.
            Return SilaMarbleCategories.Effective(Category, ServiceName)
        End Get
    End Property
End Class

''' <summary>A technician who performs a service and the wage paid to them.</summary>
Public NotInheritable Class VelratoMarbleTechnicianRate
    Public Property ServiceItemID As Long
    Public Property TechnicianTreeID As Long
    Public Property TechnicianName As String = ""
    Public Property WageUnit As SilaMarbleUnit = SilaMarbleUnit.LinearMeter
    Public Property WageKind As SilaMarbleRateKind = SilaMarbleRateKind.Value
    Public Property WageRate As Decimal
    Public Property Enabled As Boolean = True
End Class

''' <summary>A version of the service catalog.</summary>
Public NotInheritable Class VelratoMarbleCatalog
    Public Property Version As Long
    Public Property Services As New List(Of VelratoMarbleServiceDefinition)()
    Public Property TechnicianRates As New List(Of VelratoMarbleTechnicianRate)()
End Class

''' <summary>What a catalog write reports back to the UI: the version it
''' produced, how it resolved, and the affected rows.</summary>
Public NotInheritable Class VelratoMarbleCatalogChange
    Public Property Version As Long
    ''' <summary>
    ''' If a change is built without setting Outcome, it reports Saved.
    ''' </summary>
    Public Property Outcome As SilaMarbleCatalogOutcome = SilaMarbleCatalogOutcome.Saved
    Public Property PriceWritten As Boolean
    Public Property Service As VelratoMarbleServiceDefinition
    Public Property TechnicianRates As New List(Of VelratoMarbleTechnicianRate)()
End Class

''' <summary>
''' A save reports the group by GroupID and each operation by its OperationID.
''' </summary>
Public NotInheritable Class VelratoMarbleSaveResult
    Public Property GroupID As Guid
    Public Property Version As Long
    Public Property MaterialLineID As Long?
    ''' <summary>Persisted numeric invoice_line_id for each operation draft.</summary>
    Public Property OperationLineIDs As New Dictionary(Of Guid, Long)()
End Class
