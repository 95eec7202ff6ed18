''' <summary>
''' Mutable holder of outcome values: success and skip flags, counts of changed movements, updated
''' and kept journals, affected and locked documents, a cost difference, an SQL error number,
''' preview and apply flags, result text and blocker messages; ResultText and Blockers start empty,
''' never null.
''' </summary>
Public NotInheritable Class VelratoBackdatedCostReplayResult
    Public Success As Boolean
    Public SkippedNoLaterMovements As Boolean
    Public SkippedNotStockDocument As Boolean
    Public SkippedDocumentMissing As Boolean
    Public ChangedMovements As Integer
    Public UpdatedJournals As Integer
    Public RecordedNotice As Boolean
    Public ResultText As String = ""
    Public SqlErrorNumber As Integer
    Public PreviewOnly As Boolean
    Public CanApply As Boolean
    Public AffectedDocuments As Integer
    Public CostDifference As Decimal
    Public LockedLaterDocuments As Integer
    Public KeptJournals As Integer
    Public DocumentDate As DateTime
    Public Blockers As New List(Of String)
End Class
