''' <summary>
''' Sealed data holder for one numbered row; both text properties start empty rather than Nothing,
''' and a nullable ItemCost keeps a missing cost apart from zero.
''' </summary>
Public NotInheritable Class SilaItemJardMemoImportLine
    Public Property RowNumber As Integer
    Public Property ItemID As Long
    Public Property UnitID As Long
    Public Property PhysicalQty As Decimal
    Public Property SlahiaDateText As String = ""
    Public Property ItemCost As Decimal?
    Public Property Note As String = ""
End Class
