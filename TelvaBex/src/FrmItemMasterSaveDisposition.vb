''' <summary>
''' Two after-save outcomes; StayInManagement is zero and therefore the default.
''' </summary>
Public Enum FrmItemMasterSaveDisposition
    StayInManagement
    ReturnAndSelect
End Enum
