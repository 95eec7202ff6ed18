''' <summary>A single parsed inventory count line awaiting confirmation.</summary>
Public Class VelratoInventoryCountLineDraft
    Public Property LineIndex As Integer = 0
    Public Property RawText As String = ""
    Public Property ItemText As String = ""
    Public Property ItemId As Integer = 0
    Public Property ItemNo As String = ""
    Public Property ItemName As String = ""
    Public Property ItemHasSlahia As Boolean = False
    Public Property UnitID As Integer = 0
    Public Property UnitName As String = ""
    ''' <summary>
    ''' Starts at 1 rather than 0, unlike the other numeric fields of the line.
    ''' </summary>
    Public Property UnitKmia As Decimal = 1D
    ''' <summary>
    ''' Nullable, so Nothing can mean that no counted quantity was given for the line, which stays
    ''' distinct from an explicit count of zero.
    ''' </summary>
    Public Property PhysicalQty As Decimal? = Nothing
    Public Property BookQty As Decimal = 0D
    Public Property DifferenceQty As Decimal = 0D
    Public Property DifferenceType As String = ""
    Public Property UnitCost As Decimal = 0D
    Public Property BaseUnitCost As Decimal = 0D
    Public Property DifferenceValue As Decimal = 0D
    Public Property Note As String = ""
    Public Property CandidateJson As String = ""
End Class

''' <summary>Pending inventory count draft waiting for confirmation and save.</summary>
Public Class VelratoInventoryCountDraft
    Public Property SessionId As String = ""
    Public Property ChatId As Long = 0L
    Public Property OriginalText As String = ""
    Public Property SheetId As Integer = 0
    Public Property SheetName As String = ""
    Public Property SheetTblNoName As String = ""
    Public Property StopFatoraQaid As Boolean = False
    Public Property AdjustmentAccountId As Integer = 0
    Public Property SkipSetItemOrHesabMelsavel As Boolean = False
    Public Property StoreText As String = ""
    Public Property StoreId As Integer = 0
    Public Property StoreName As String = ""
    Public Property CostCenterId As Integer = 0
    Public Property CostCenterName As String = ""
    Public Property MissingField As String = ""
    ''' <summary>
    ''' A value of -1 lies outside every list index, so it can mean that no line is singled out,
    ''' whereas 0 would name the first entry of Lines.
    ''' </summary>
    Public Property MissingLineIndex As Integer = -1
    ''' <summary>
    ''' Created empty with each draft, so lines can be added straight away without a null check.
    ''' </summary>
    Public Property Lines As New List(Of VelratoInventoryCountLineDraft)()
    ''' <summary>
    ''' Taken from the local clock (Date.Now, not UTC) when the draft object is constructed, not
    ''' when it is saved.
    ''' </summary>
    Public Property CreatedAt As DateTime = Date.Now
End Class

''' <summary>Result persisted after a successful inventory count save.</summary>
Public Class VelratoInventoryCountSaveResult
    Public Property FatoraID As Integer = 0
    Public Property DocumentNo As String = ""
    Public Property DocumentType As Integer = 0
    Public Property QaidID As Integer = 0
    Public Property LineCount As Integer = 0
    Public Property TotalShortageValue As Decimal = 0D
    Public Property TotalSurplusValue As Decimal = 0D
    ''' <summary>
    ''' Empty string is the default, so a save result carries no warning text unless one is
    ''' assigned.
    ''' </summary>
    Public Property AccountBalanceWarning As String = ""
End Class
