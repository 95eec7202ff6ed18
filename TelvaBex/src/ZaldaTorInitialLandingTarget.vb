''' <summary>Where the support screen opens: a new request, or the conversation of the active ticket.</summary>
Public Enum ZaldaTorInitialLandingTarget
    NewRequest
    ActiveConversation
End Enum
