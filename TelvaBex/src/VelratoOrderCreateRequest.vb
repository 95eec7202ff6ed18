''' <summary>
''' Carries request settings as plain mutable properties with no validation; Basis starts as
''' SilaOrderBillBasis.Auto, both Long-keyed dictionaries start as Nothing, and ExpectedDate and
''' EstelamType are nullable, so readers must check them before use.
''' </summary>
Public NotInheritable Class VelratoOrderCreateRequest
    Public Property SourceDocType As Long
    Public Property SourceFatoraID As Long
    Public Property Kind As SilaDocumentLinkKind
    Public Property Basis As SilaOrderBillBasis = SilaOrderBillBasis.Auto
    Public Property TargetSheetID As Long
    Public Property LineQuantities As Dictionary(Of Long, Decimal)
    Public Property LinePrices As Dictionary(Of Long, Decimal)
    Public Property TreeID As Long
    Public Property ExpectedDate As Date?
    Public Property Note As String
    Public Property EstelamType As Byte?
    Public Property StoreID As Long
    Public Property BeyondRemaining As Boolean
End Class
