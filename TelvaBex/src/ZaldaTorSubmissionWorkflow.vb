''' <summary>
''' What a support submission goes through: the support server transport (Nothing when no profile
''' is configured), the local outbox for reports queued offline, and the remote-access client with
''' its saved password.
''' </summary>
Public NotInheritable Class ZaldaTorSubmissionWorkflow
    Public ReadOnly Property Transport As ZaldaTorSqlTransport
    Public ReadOnly Property Outbox As ZaldaTorOutbox
    Public ReadOnly Property RemoteAccess As ISilaRustDeskClient
    Public ReadOnly Property RemoteAccessPassword As String

    Public Sub New(transport As ZaldaTorSqlTransport, outbox As ZaldaTorOutbox, remoteAccess As ISilaRustDeskClient, remoteAccessPassword As String)
        Me.Transport = transport
        Me.Outbox = outbox
        Me.RemoteAccess = remoteAccess
        Me.RemoteAccessPassword = remoteAccessPassword
    End Sub

    ' Sends the draft to the support server. A product without support gets a disabled result;
    ' with no transport, or when the server cannot be reached, the draft is held in the outbox
    ' and the result is queued under its local number.
    Public Function Submit(systemType As String, planCode As String, draft As ZaldaTorTicketDraft) As ZaldaTorSubmissionResult
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        If Not ZaldaTorProductPolicy.IsEnabled(systemType, planCode) Then Return New ZaldaTorSubmissionResult With {.IsDisabled = True}
        If Transport IsNot Nothing Then
            Try
                Return Transport.Submit(draft)
            Catch ex As Exception When Outbox IsNot Nothing AndAlso ZaldaTorFailurePresenter.FromExceptionDetails(ex, "").Kind = ZaldaTor.Core.SupportSubmissionFailureKind.ConnectionUnavailable
            End Try
        End If
        If Outbox Is Nothing Then Throw New ZaldaTorTransportUnavailableException("No support transport or outbox is configured.")
        Return New ZaldaTorSubmissionResult With {.IsQueued = True, .PublicNumber = Outbox.Enqueue(draft)}
    End Function
End Class
