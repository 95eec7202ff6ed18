' The order links of one workflow target as read before approving it: its live links and what
' re-matching them to the saved lines would give (Refused blocks the approval, with the reason in
' Message). The connection it was read on is kept for the evaluation that follows.
Public NotInheritable Class SilaDocumentLinkInfo
    Public Property ConnectionString As String
    Public Property DocType As Long
    Public Property FatoraID As Long
    Public Property Links As New List(Of SilaDocumentLink)
    Public Property Outcome As SilaDocumentLinkOutcome = SilaDocumentLinkOutcome.NothingToRecord
    Public Property Message As String = String.Empty
End Class
