''' <summary>Commands of the online store screens; each button carries the one it runs.</summary>
Public Enum SilaStoreAction
    Setup
    SaveSettings
    Health
    Log
    Help
    More
    Refresh
    Sync
    Retry
    Upgrade
    Link
    Unlink
    SqlAccount
    Import
    Orders
    Invoice
    Approve
    Deliver
    CancelOrder
    Review
    ReviewPrice
    Details
    Policies
    SavePolicy
    AccountPrice
    Bulk
    ApplyBulk
    Publish
    Images
    AddImage
    DeleteImage
    ImageCaption
    MoveUp
    MoveDown
End Enum
