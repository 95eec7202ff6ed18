''' <summary>
''' Carries the input for one posting as plain auto-properties, with no logic or validation.
''' SlahiaDate and DocumentClassification are nullable and may be absent. Every other numeric or
''' date property defaults to zero or Date.MinValue when the caller leaves it unset.
''' </summary>
Public Class SilaItemJardPostRequest
    Public Property ExistingFatoraID As Long
    Public Property SheetID As Long
    Public Property SheetName As String
    Public Property TblNoName As String
    Public Property StoreID As Long
    Public Property TreeCostID As Long
    Public Property ShiftID As Long
    Public Property ItemID As Long
    Public Property ItemName As String
    Public Property UnitID As Long
    Public Property UnitFactor As Decimal
    Public Property PhysicalQuantity As Decimal
    Public Property ExpectedBookQuantity As Decimal
    Public Property BaseItemCost As Decimal
    Public Property SlahiaDate As Date?
    Public Property GarmetraAmalID As Long
    Public Property GarmetraAmalHarakaType As Long
    Public Property CountDate As Date
    Public Property DocumentClassification As SilaDocumentClassificationLevel?
End Class
