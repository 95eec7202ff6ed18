''' <summary>
''' Ticket outbox: Enqueue returns a string; pending drafts are listed, and removed or acknowledged
''' with a public number by Guid; acknowledgments are listed and dismissed by Guid.
''' </summary>
Public Interface IZaldaTorOutbox
    Function Enqueue(ByVal draft As ZaldaTorTicketDraft) As String
    Function GetPending() As IList(Of ZaldaTorTicketDraft)
    Sub Remove(ByVal clientRequestId As Guid)
    Sub Acknowledge(ByVal clientRequestId As Guid, ByVal publicNumber As String)
    Function GetAcknowledgments() As IList(Of ZaldaTorOutboxAcknowledgment)
    Sub DismissAcknowledgment(ByVal clientRequestId As Guid)
End Interface
