''' <summary>
''' Holds the original request, the analysis kind, and the item and store texts as strings, each
''' defaulting to empty.
''' </summary>
Friend Class SilaInventoryAnalysisItemPendingState
    Public Property OriginalText As String = ""
    Public Property AnalysisKind As String = ""
    Public Property ItemText As String = ""
    Public Property StoreText As String = ""
End Class
