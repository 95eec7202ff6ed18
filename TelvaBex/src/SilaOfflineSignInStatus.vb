''' <summary>Outcome of an offline sign-in.</summary>
Public Enum SilaOfflineSignInStatus
    Success
    StoreUnavailable
    NotProvisioned
    UnknownUser
    WrongPassword
    LockedFor
    Expired
    ClockWentBack
End Enum
