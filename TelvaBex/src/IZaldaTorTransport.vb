Public Interface IZaldaTorTransport
    ''' <summary>
    ''' Submit sends one draft and returns a ZaldaTorSubmissionResult.
    ''' </summary>
    Function Submit(ByVal draft As ZaldaTorTicketDraft) As ZaldaTorSubmissionResult
End Interface
