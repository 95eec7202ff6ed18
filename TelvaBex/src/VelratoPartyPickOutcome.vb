''' <summary>What picking a party account leads to: an existing link, a choice, a new account, or nothing.</summary>
Public Enum VelratoPartyPickOutcome
    Unavailable
    UseExisting
    ChooseLink
    ChooseControl
    ChooseLinkOrControl
    CreateWithControl
    CreateUnderControl
End Enum
