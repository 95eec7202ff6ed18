''' <summary>
''' Decides whether a new ticket may be created: never while an official open ticket exists, always
''' when no local requests are pending, and otherwise only after the ticket list has loaded.
''' </summary>
Public NotInheritable Class ZaldaTorNewTicketAvailability

    Private Sub New()
    End Sub

    Public Shared Function CanCreate(hasOfficialOpenTicket As Boolean,
                                     ticketListLoaded As Boolean,
                                     pendingLocalCount As Integer) As Boolean
        If hasOfficialOpenTicket Then
            Return False
        End If

        If pendingLocalCount <= 0 Then
            Return True
        End If

        Return ticketListLoaded
    End Function

End Class
