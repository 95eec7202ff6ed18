''' <summary>
''' Carries account, receipt-kind, document-type, book-option, plan and match-count values as
''' settable properties: strings start empty, numbers zero, and each instance gets its own new lists
''' and SilaQueryPlan rather than Nothing.
''' </summary>
Public Class SilaReceiptBatchPrintDraft
    Public Property OriginalText As String = ""
    Public Property AccountText As String = ""
    Public Property AccountId As Integer = 0
    Public Property AccountName As String = ""
    Public Property AccountCode As String = ""
    Public Property ReceiptKind As String = ""
    Public Property SelectedDocumentTypeIds As New List(Of Integer)
    Public Property BookOptions As New List(Of VelratoSuggestionOption)
    Public Property Plan As New SilaQueryPlan
    Public Property MatchedCount As Integer = 0
End Class
