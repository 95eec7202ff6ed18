''' <summary>Steps recorded as evidence of one screen operation; Post and Display follow a confirmed Save.</summary>
Public Enum VelratoOperationStep
    Prepare
    Validate
    Save
    Post
    Display
End Enum
