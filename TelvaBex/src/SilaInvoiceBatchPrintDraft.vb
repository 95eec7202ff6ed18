''' <summary>
''' Holds a batch print request as settable properties: the original and account text, the resolved
''' account, the selected document type IDs, the book options, a query plan and the matched count.
''' Each instance creates its own lists and plan.
''' </summary>
Public Class SilaInvoiceBatchPrintDraft
    Public Property OriginalText As String = ""
    Public Property AccountText As String = ""
    Public Property AccountId As Integer = 0
    Public Property AccountName As String = ""
    Public Property AccountCode As String = ""
    Public Property DocumentKind As String = ""
    Public Property SelectedDocumentTypeIds As New List(Of Integer)
    Public Property BookOptions As New List(Of VelratoSuggestionOption)
    Public Property Plan As New SilaQueryPlan
    Public Property MatchedCount As Integer = 0
End Class
