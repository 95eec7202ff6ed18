''' <summary>
''' Holds the support-ticket state machine and per-mode checks on commercial terms. CanTransition
''' allows only the listed forward moves, with Cancelled reachable only before resolution and
''' Closed, Cancelled or unlisted statuses allowing nothing further. CanAcceptConversation trims the
''' status code and parses it case-insensitively; it refuses blank or unparseable codes and terminal
''' statuses. ValidateCommercialAction requires fields by mode: a positive amount, currency and
''' description for quotes, a reference or note for external agreements, and a reason for emergency
''' work, while the free and included modes need nothing.
''' </summary>
Public NotInheritable Class SupportWorkflowPolicy
    Private Sub New()
    End Sub

    Public Shared Function CanTransition(currentStatus As SupportTicketStatus, nextStatus As SupportTicketStatus) As Boolean
        Select Case currentStatus
            Case SupportTicketStatus.NewTicket
                Return nextStatus = SupportTicketStatus.Assigned OrElse nextStatus = SupportTicketStatus.Cancelled
            Case SupportTicketStatus.Assigned
                Return nextStatus = SupportTicketStatus.InProgress OrElse nextStatus = SupportTicketStatus.Cancelled
            Case SupportTicketStatus.InProgress
                Return nextStatus = SupportTicketStatus.AwaitingCustomerApproval OrElse
                       nextStatus = SupportTicketStatus.ResolvedAwaitingCustomer OrElse
                       nextStatus = SupportTicketStatus.Cancelled
            Case SupportTicketStatus.AwaitingCustomerApproval
                Return nextStatus = SupportTicketStatus.InProgress OrElse nextStatus = SupportTicketStatus.Cancelled
            Case SupportTicketStatus.ResolvedAwaitingCustomer
                Return nextStatus = SupportTicketStatus.Closed OrElse nextStatus = SupportTicketStatus.Disputed
            Case SupportTicketStatus.Disputed
                Return nextStatus = SupportTicketStatus.InProgress OrElse nextStatus = SupportTicketStatus.Closed
            Case SupportTicketStatus.Closed, SupportTicketStatus.Cancelled
                Return False
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsTerminal(status As SupportTicketStatus) As Boolean
        Return status = SupportTicketStatus.Closed OrElse status = SupportTicketStatus.Cancelled
    End Function

    Public Shared Function CanAcceptConversation(statusCode As String) As Boolean
        If String.IsNullOrWhiteSpace(statusCode) Then
            Return False
        End If

        Dim status As SupportTicketStatus
        If Not [Enum].TryParse(statusCode.Trim(), True, status) Then
            Return False
        End If

        Return Not IsTerminal(status)
    End Function

    Public Shared Function ValidateCommercialAction(input As SupportCommercialActionInput) As SupportPolicyValidationResult
        If input Is Nothing Then
            Return SupportPolicyValidationResult.Invalid("Commercial action is required.")
        End If

        Select Case input.Mode
            Case SupportCommercialMode.CourtesyFree, SupportCommercialMode.IncludedService
                Return SupportPolicyValidationResult.Valid()
            Case SupportCommercialMode.QuoteApproval
                If input.Amount <= 0D Then
                    Return SupportPolicyValidationResult.Invalid("Quote amount must be greater than zero.")
                End If
                If String.IsNullOrWhiteSpace(input.Currency) Then
                    Return SupportPolicyValidationResult.Invalid("Quote currency is required.")
                End If
                If String.IsNullOrWhiteSpace(input.Description) Then
                    Return SupportPolicyValidationResult.Invalid("Quote description is required.")
                End If
                Return SupportPolicyValidationResult.Valid()
            Case SupportCommercialMode.ExternalAgreement
                If String.IsNullOrWhiteSpace(input.AgreementReference) AndAlso String.IsNullOrWhiteSpace(input.Note) Then
                    Return SupportPolicyValidationResult.Invalid("An external agreement reference or note is required.")
                End If
                Return SupportPolicyValidationResult.Valid()
            Case SupportCommercialMode.EmergencyPostPriced
                If String.IsNullOrWhiteSpace(input.EmergencyReason) Then
                    Return SupportPolicyValidationResult.Invalid("Emergency work requires a reason.")
                End If
                Return SupportPolicyValidationResult.Valid()
            Case Else
                Return SupportPolicyValidationResult.Invalid("Unsupported commercial mode.")
        End Select
    End Function
End Class
