''' <summary>
''' Plain property bag for one item's ID, name, code, flags and cost; both strings default to empty
''' rather than Nothing.
''' </summary>
Public NotInheritable Class SilaImportItemInfo
    Public Property ItemID As Long
    Public Property ItemName As String = ""
    Public Property ItemCode As String = ""
    Public Property IsStopped As Boolean
    Public Property HasSlahia As Boolean
    Public Property ItemCost As Decimal
    Public Property HasSerialNumber As Boolean
End Class
