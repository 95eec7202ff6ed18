''' <summary>
''' The support outbox of this run, as the support screen reads it: how many requests still wait
''' to be sent and which were acknowledged since the last look.
''' </summary>
Friend NotInheritable Class ZaldaTorOutboxStore

    Private Shared _current As ZaldaTorOutbox

    Private Sub New()
    End Sub

    ''' <summary>Set when the support context builds its outbox.</summary>
    Friend Shared Property Current As ZaldaTorOutbox
        Get
            Return _current
        End Get
        Set(value As ZaldaTorOutbox)
            _current = value
        End Set
    End Property

    ''' <summary>An empty status when no outbox was opened in this run.</summary>
    Friend Shared Function GetStatus() As ZaldaTorOutboxStatus
        Dim outbox = _current
        If outbox Is Nothing Then Return New ZaldaTorOutboxStatus()
        Dim status As New ZaldaTorOutboxStatus() With {.PendingCount = outbox.GetPending().Count, .Acknowledgments = outbox.GetAcknowledgments()}
        status.CorruptCount = outbox.CorruptCount
        Return status
    End Function

    ''' <summary>Dismisses acknowledgments that were shown.</summary>
    Friend Shared Sub Clear(acknowledgments As IEnumerable(Of ZaldaTorOutboxAcknowledgment))
        Dim outbox = _current
        If outbox Is Nothing OrElse acknowledgments Is Nothing Then Return
        For Each acknowledgment In acknowledgments
            outbox.DismissAcknowledgment(acknowledgment.ClientRequestId)
        Next
    End Sub
End Class
