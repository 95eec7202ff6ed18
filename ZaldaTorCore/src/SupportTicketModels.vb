''' <summary>
''' Holds the data shapes for creating and reading support tickets and for showing a ticket's
''' conversation. Request, result, snapshot and commercial-input classes are plain property bags,
''' and the policy validation result can only be built through its Valid and Invalid factories. A
''' conversation item exposes a derived StableKey. The perspective mapper turns an item plus the
''' viewer's perspective into a placement: side, avatar position and visibility. The auto-scroll
''' policy turns flags about the latest refresh into a scroll action; the mapper and the policy are
''' stateless shared functions behind private constructors, so they are called without an instance.
''' </summary>
Public NotInheritable Class CreateSupportTicketRequest
    Public Property CompanyId As String
    Public Property Title As String
    Public Property Description As String
    Public Property RequestedById As String
    Public Property Priority As SupportPriority
    Public Property EntryPoint As SupportEntryPoint
    Public Property CommercialMode As SupportCommercialMode
End Class

Public NotInheritable Class CreateSupportTicketResult
    Public Property IsCreated As Boolean
    Public Property TicketId As Guid
    Public Property Ticket As SupportTicketSnapshot
    Public Property ErrorMessage As String
End Class

Public NotInheritable Class SupportTicketSnapshot
    Public Property TicketId As Guid
    Public Property CompanyId As String
    Public Property Title As String
    Public Property Description As String
    Public Property Status As SupportTicketStatus
    Public Property Priority As SupportPriority
    Public Property CommercialMode As SupportCommercialMode
    Public Property CreatedAtUtc As DateTime
    Public Property UpdatedAtUtc As DateTime
    Public Property AssignedToId As String
End Class

Public NotInheritable Class SupportCommercialActionInput
    Public Property Mode As SupportCommercialMode
    Public Property Amount As Decimal
    Public Property Currency As String
    Public Property Description As String
    Public Property AgreementReference As String
    Public Property Note As String
    Public Property EmergencyReason As String
End Class

Public NotInheritable Class SupportPolicyValidationResult
    ''' <summary>
    ''' The constructor is private, so instances come only from Valid, which leaves ErrorMessage as
    ''' Nothing, or from Invalid, which passes the message through unchecked.
    ''' </summary>
    Private Sub New(isValid As Boolean, errorMessage As String)
        Me.IsValid = isValid
        Me.ErrorMessage = errorMessage
    End Sub

    Public ReadOnly Property IsValid As Boolean
    Public ReadOnly Property ErrorMessage As String

    Public Shared Function Valid() As SupportPolicyValidationResult
        Return New SupportPolicyValidationResult(True, Nothing)
    End Function

    Public Shared Function Invalid(errorMessage As String) As SupportPolicyValidationResult
        Return New SupportPolicyValidationResult(False, errorMessage)
    End Function
End Class

Public NotInheritable Class SupportConversationItem
    Public Property EventId As Long?
    Public Property ClientRequestId As Guid?
    Public Property Kind As SupportConversationKind
    Public Property Caption As String
    Public Property Text As String
    Public Property ActorName As String
    Public Property ActorType As SupportActorType
    Public Property OccurredAtUtc As DateTime
    Public Property Visibility As SupportVisibility
    Public Property AttachmentId As Long?
    Public Property AttachmentName As String
    Public Property DurationSeconds As Integer

    Public Property RustDeskId As String


    ''' <summary>
    ''' Keys are chosen by precedence: a positive EventId wins, then a positive AttachmentId, then a
    ''' non-empty ClientRequestId; zero or negative ids are skipped, and an empty string comes back
    ''' when nothing qualifies. For example, EventId 42 with InternalOnly visibility gives
    ''' "event:42:internal", and the same event as shared gives "event:42:shared", so the two keys
    ''' differ. Because the earlier branches take precedence, an item's key changes from
    ''' "temporary:" to "event:" or "attachment:" once one of those ids is set.
    ''' </summary>
    Public ReadOnly Property StableKey As String
        Get
            If EventId.HasValue AndAlso EventId.Value > 0 Then
                Dim visibilityKey = If(Visibility = SupportVisibility.InternalOnly, "internal", "shared")
                ' Invariant culture keeps the digits free of locale-specific formatting, so the
                ' same event yields the same key on every machine.
                Return "event:" & EventId.Value.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & visibilityKey
            End If

            If AttachmentId.HasValue AndAlso AttachmentId.Value > 0 Then
                Return "attachment:" & AttachmentId.Value.ToString(Globalization.CultureInfo.InvariantCulture)
            End If

            If ClientRequestId.HasValue AndAlso ClientRequestId.Value <> Guid.Empty Then
                Return "temporary:" & ClientRequestId.Value.ToString("D")
            End If

            Return String.Empty
        End Get
    End Property
End Class

Public NotInheritable Class SupportConversationPlacement
    Public Property Side As SupportConversationSide
    Public Property AvatarSide As SupportConversationSide
    Public Property ShowAvatar As Boolean
    Public Property IsVisible As Boolean
End Class

Public NotInheritable Class SupportConversationPerspectiveMapper
    Private Sub New()
    End Sub

    Public Shared Function Resolve(item As SupportConversationItem, perspective As SupportConversationPerspective) As SupportConversationPlacement
        If item Is Nothing Then
            Throw New ArgumentNullException(NameOf(item))
        End If

        ' This check runs before the internal-note branch below, so a customer gets a hidden,
        ' centered placement for internal-only items, internal notes and remote access cards,
        ' while other perspectives still see internal notes.
        If perspective = SupportConversationPerspective.Customer AndAlso
           (item.Visibility = SupportVisibility.InternalOnly OrElse
            item.Kind = SupportConversationKind.InternalNote OrElse
            item.Kind = SupportConversationKind.RemoteAccessCard) Then
            Return Centered(False)
        End If

        ' Internal notes and system events are centered whatever their actor; for customers only
        ' system events can reach this point.
        If item.Kind = SupportConversationKind.InternalNote OrElse
           item.Kind = SupportConversationKind.SystemEvent Then
            Return Centered(True)
        End If

        ' Any perspective other than Customer is treated as the staff view. Example: a
        ' technician's message is Left for a customer and Right for staff, and a client's message
        ' is Right for a customer and Left for staff, so the viewer's own party always sits on the
        ' right. Actor types not listed fall back to a centered, visible placement.
        Select Case item.ActorType
            Case SupportActorType.Technician, SupportActorType.Manager
                Dim otherSide = If(perspective = SupportConversationPerspective.Customer,
                                  SupportConversationSide.Left,
                                  SupportConversationSide.Right)
                Return OnSide(otherSide)
            Case SupportActorType.Client
                Dim ownSide = If(perspective = SupportConversationPerspective.Customer,
                                SupportConversationSide.Right,
                                SupportConversationSide.Left)
                Return OnSide(ownSide)
            Case Else
                Return Centered(True)
        End Select
    End Function

    ''' <summary>
    ''' The avatar always shares the bubble's side and is always shown.
    ''' </summary>
    Private Shared Function OnSide(side As SupportConversationSide) As SupportConversationPlacement
        Return New SupportConversationPlacement With {
            .Side = side,
            .AvatarSide = side,
            .ShowAvatar = True,
            .IsVisible = True
        }
    End Function

    ''' <summary>
    ''' Centered placements never show an avatar; only visibility varies.
    ''' </summary>
    Private Shared Function Centered(isVisible As Boolean) As SupportConversationPlacement
        Return New SupportConversationPlacement With {
            .Side = SupportConversationSide.Center,
            .AvatarSide = SupportConversationSide.Center,
            .ShowAvatar = False,
            .IsVisible = isVisible
        }
    End Function
End Class

Public NotInheritable Class SupportConversationScrollAnchor
    Public Property ItemKey As String
    Public Property FocusedItemKey As String
    Public Property OffsetPixels As Integer
End Class

Public NotInheritable Class SupportConversationScrollContext
    Public Property IsInitialLoad As Boolean
    Public Property SelectedTicketChanged As Boolean
    Public Property LocalMessageSent As Boolean
    Public Property WasAtLatest As Boolean
    Public Property HasNewItems As Boolean
End Class

Public NotInheritable Class SupportConversationAutoScrollPolicy
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A null context throws instead of defaulting to an action.
    ''' </summary>
    Public Shared Function Decide(context As SupportConversationScrollContext) As SupportConversationScrollAction
        If context Is Nothing Then
            Throw New ArgumentNullException(NameOf(context))
        End If

        ' Any of these four flags forces a jump to the latest item even when HasNewItems is also
        ' true. For example, WasAtLatest false with HasNewItems true gives
        ' PreserveAnchorAndShowUnread, and all flags false gives PreserveAnchor.
        If context.IsInitialLoad OrElse context.SelectedTicketChanged OrElse context.LocalMessageSent OrElse context.WasAtLatest Then
            Return SupportConversationScrollAction.ScrollLatest
        End If

        If context.HasNewItems Then
            Return SupportConversationScrollAction.PreserveAnchorAndShowUnread
        End If

        Return SupportConversationScrollAction.PreserveAnchor
    End Function
End Class
