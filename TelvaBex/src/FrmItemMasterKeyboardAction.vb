''' <summary>
''' Three keyboard outcomes; None is zero, the value of an unset field.
''' </summary>
Public Enum FrmItemMasterKeyboardAction
    None
    SuppressItemCommand
    ReturnToItem
End Enum
