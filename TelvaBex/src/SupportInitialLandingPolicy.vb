' Chooses where the support screen lands first: the most recently updated ticket that can still
' accept conversation, or a new-request form when none qualifies. ZaldaTorInitialLandingDecision
' carries the chosen target with its ticket id, which is 0 for a new request.
' ZaldaTorInitialLandingPolicy.TryResolve fills it in only on the first call to each policy
' instance.
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorInitialLandingDecision

    Public Sub New(target As ZaldaTorInitialLandingTarget, ticketId As Long)
        Me.Target = target
        Me.TicketId = ticketId
    End Sub

    Public ReadOnly Property Target As ZaldaTorInitialLandingTarget
    Public ReadOnly Property TicketId As Long

End Class

Public NotInheritable Class ZaldaTorInitialLandingPolicy

    Private _resolved As Boolean

    Public Function TryResolve(tickets As IEnumerable(Of ZaldaTorTicketListItemViewModel),
                               ByRef decision As ZaldaTorInitialLandingDecision) As Boolean
        ' Later calls return False and leave decision unchanged, so the caller acts on the first
        ' result only.
        If _resolved Then Return False

        ' The flag is set before the query runs, so if the query throws, later calls still return
        ' False.
        _resolved = True
        ' A null list counts as empty, and null items and tickets whose status cannot accept
        ' conversation are skipped; ties on UpdatedAtUtc go to the higher TicketId.
        Dim active_ticket = If(tickets, Enumerable.Empty(Of ZaldaTorTicketListItemViewModel)()) _
            .Where(Function(item) item IsNot Nothing AndAlso SupportWorkflowPolicy.CanAcceptConversation(item.StatusCode)) _
            .OrderByDescending(Function(item) item.UpdatedAtUtc) _
            .ThenByDescending(Function(item) item.TicketId) _
            .FirstOrDefault()
        decision = If(active_ticket Is Nothing,
                      New ZaldaTorInitialLandingDecision(ZaldaTorInitialLandingTarget.NewRequest, 0),
                      New ZaldaTorInitialLandingDecision(ZaldaTorInitialLandingTarget.ActiveConversation, active_ticket.TicketId))
        Return True
    End Function

End Class
