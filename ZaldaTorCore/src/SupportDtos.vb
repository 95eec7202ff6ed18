''' <summary>
''' Members are numbered implicitly from 0. The *Code lookups accept numeric text, so reordering
''' or inserting members changes which label a stored number gets.
''' </summary>
Public Enum SupportTicketStatus
    NewTicket = 0
    Assigned
    InProgress
    AwaitingCustomerApproval
    ResolvedAwaitingCustomer
    Disputed
    Closed
    Cancelled
End Enum

Public Enum SupportPriority
    Normal = 0
    Urgent
    Critical
End Enum

Public Enum SupportCommercialMode
    CourtesyFree = 0
    IncludedService
    QuoteApproval
    ExternalAgreement
    EmergencyPostPriced
End Enum

Public Enum SupportActorType
    Client = 0
    Technician
    Manager
    SystemActor
End Enum

Public Enum SupportVisibility
    ''' <summary>
    ''' SharedWithClient is 0, so a visibility left at its default is shared with the client rather
    ''' than internal.
    ''' </summary>
    SharedWithClient = 0
    InternalOnly
End Enum

Public Enum SupportAttachmentKind
    IssueEvidence = 0
    ServiceReport
    Quote
    Approval
    Invoice
    Other
    ''' <summary>
    ''' VoiceMessage follows Other and takes the number 6.
    ''' </summary>
    VoiceMessage
End Enum

''' <summary>
''' None is 0, so a default-initialised value reports no failure.
''' </summary>
Public Enum SupportSubmissionFailureKind
    None = 0
    Validation
    LicenseUnavailable
    CustomerUnavailable
    ConnectionUnavailable
    DatabaseUnavailable
    PermissionDenied
    InstallationIncomplete
    Unexpected
End Enum

Public Enum SupportEntryPoint
    CompanySelection = 0
    Login
    ClassicMain
    Workspace
    QrShortcut
    MainShell
    Settings
    WorkspaceSettings
    DesktopBrowser
End Enum

Public Enum SupportVoiceRecordingStage
    ''' <summary>
    ''' Idle is 0, so an unset recording stage reads as Idle.
    ''' </summary>
    Idle = 0
    Recording
    Uploading
    RetryableFailure
    Completed
End Enum

Public Enum SupportRole
    ''' <summary>
    ''' Manager is 0, so a role left at its default is Manager, not Viewer.
    ''' </summary>
    Manager = 0
    Technician
    Viewer
End Enum

Public Enum SupportConversationKind
    ClientMessage = 0
    VelratoMessage
    InternalNote
    SystemEvent
    RemoteAccessCard
    ''' <summary>
    ''' VoiceMessage here is 5, while SupportAttachmentKind.VoiceMessage is 6, so converting between
    ''' the two enums by number gives a different member.
    ''' </summary>
    VoiceMessage
End Enum

Public Enum SupportConversationPerspective
    SupportStaff = 0
    Customer
End Enum

Public Enum SupportConversationSide
    Left = 0
    Right
    Center
End Enum

Public Enum SupportConversationScrollAction
    ''' <summary>
    ''' ScrollLatest is 0, so it is the scroll action a default-initialised value carries.
    ''' </summary>
    ScrollLatest = 0
    PreserveAnchor
    PreserveAnchorAndShowUnread
End Enum
