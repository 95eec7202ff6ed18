''' <summary>How the recipient editor was closed.</summary>
Public Enum VelratoWhatsAppDialogCommitAction
    Cancel
    Save
    SaveAndAddAnother
End Enum
